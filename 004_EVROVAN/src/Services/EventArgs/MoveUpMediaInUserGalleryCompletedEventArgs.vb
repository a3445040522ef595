Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the MoveUpMediaInUserGallery event Completed event.
''' </summary>
Public Class MoveUpMediaInUserGalleryCompletedEventArgs
    Inherits MoveMediaInUserGalleryCompletedEventArgs

End Class
End Namespace
