Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the MoveMediaToTopInUserGallery event
''' </summary>
Public Class MoveMediaToTopInUserGalleryCompletedEventArgs
    Inherits MoveMediaInUserGalleryCompletedEventArgs

End Class
End Namespace
