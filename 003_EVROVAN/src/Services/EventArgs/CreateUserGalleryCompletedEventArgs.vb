' Completion data for creating a gallery, carrying the gallery name and its string id.
Namespace Services.EventArgs

    Public Class CreateUserGalleryCompletedEventArgs
        Inherits SessionIdEventArgsBase

        Public Property GalleryName As String
        Public Property GalleryId As String
    End Class

End Namespace
