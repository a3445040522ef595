' Completion data for adding a media item, by its integer id, to a gallery identified by a string
' id.
Namespace Services.EventArgs

    Public Class AddToUserGalleryCompletedEventArgs
        Inherits SessionIdEventArgsBase

        Public Property GalleryId As String
        Public Property MediaId As Integer
    End Class

End Namespace
