Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the DeleteUserGallery event.
''' </summary>
Public Class DeleteUserGalleryCompletedEventArgs
    Inherits SessionIdEventArgsBase

    ''' <summary>
    ''' Gallery ids are strings here, unlike the integer media ids.
    ''' </summary>
    Public Property GalleryId As String

End Class
End Namespace
