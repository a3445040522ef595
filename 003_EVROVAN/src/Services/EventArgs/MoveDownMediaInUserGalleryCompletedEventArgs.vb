' Adds nothing to MoveMediaInUserGalleryCompletedEventArgs; GalleryId, MediaId and SessionId all
' come from it.
Namespace Services.EventArgs
    Public Class MoveDownMediaInUserGalleryCompletedEventArgs
        Inherits MoveMediaInUserGalleryCompletedEventArgs
    End Class
End Namespace
