' Subclass of MoveMediaInUserGalleryCompletedEventArgs with no members, carrying only its
' GalleryId, MediaId and SessionId.
Namespace Services.EventArgs
    Public Class MoveUpMediaInUserGalleryCompletedEventArgs
        Inherits MoveMediaInUserGalleryCompletedEventArgs
    End Class
End Namespace
