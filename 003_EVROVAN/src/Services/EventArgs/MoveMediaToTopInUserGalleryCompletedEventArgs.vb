' Declares no members; GalleryId, MediaId and SessionId come from
' MoveMediaInUserGalleryCompletedEventArgs.
Namespace Services.EventArgs
    Public Class MoveMediaToTopInUserGalleryCompletedEventArgs
        Inherits MoveMediaInUserGalleryCompletedEventArgs
    End Class
End Namespace
