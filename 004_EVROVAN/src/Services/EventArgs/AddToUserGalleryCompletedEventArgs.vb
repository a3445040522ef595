Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the AddToUserGalleryCompleted event.
''' </summary>
Public Class AddToUserGalleryCompletedEventArgs
    Inherits SessionIdEventArgsBase

    ''' <summary>
    ''' Gallery ids are strings here, while media ids are integers, as in the other gallery
    ''' arguments.
    ''' </summary>
    Public Property GalleryId As String
    Public Property MediaId As Integer

End Class
End Namespace
