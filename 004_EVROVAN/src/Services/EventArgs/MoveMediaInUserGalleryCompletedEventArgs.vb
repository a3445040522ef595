Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the MoveMediaInUserGallery event
''' </summary>
Public Class MoveMediaInUserGalleryCompletedEventArgs
    Inherits SessionIdEventArgsBase

    ''' <summary>
    ''' Base for the move up, move down and move to top arguments, which add nothing of their own.
    ''' </summary>
    Public Property GalleryId As String
    Public Property MediaId As Integer

End Class
End Namespace
