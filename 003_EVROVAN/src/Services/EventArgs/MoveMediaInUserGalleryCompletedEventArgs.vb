' Holds a string GalleryId and an integer MediaId beside the inherited SessionId.
Namespace Services.EventArgs
    Public Class MoveMediaInUserGalleryCompletedEventArgs
        Inherits SessionIdEventArgsBase
        Public Property GalleryId() As String
        Public Property MediaId() As Integer
    End Class
End Namespace
