' Completion data for deleting a gallery, which names the gallery by its string id.
Namespace Services.EventArgs

    Public Class DeleteUserGalleryCompletedEventArgs
        Inherits SessionIdEventArgsBase

        Public Property GalleryId As String
    End Class

End Namespace
