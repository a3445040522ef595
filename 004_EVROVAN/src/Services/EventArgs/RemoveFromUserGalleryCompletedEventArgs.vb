Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the RemoveFromUserGallery event
''' </summary>
Public Class RemoveFromUserGalleryCompletedEventArgs
    Inherits SessionIdEventArgsBase

#Region "Properties"

    ''' <summary>
    ''' The same id pair as the add and move arguments: a string gallery id and an integer media id.
    ''' </summary>
    Public Property GalleryId As String
    Public Property MediaId As Integer

#End Region

End Class
End Namespace
