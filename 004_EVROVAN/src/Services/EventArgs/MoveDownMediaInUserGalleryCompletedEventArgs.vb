Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the MoveDownMediaInUserGallery event
''' </summary>
Public Class MoveDownMediaInUserGalleryCompletedEventArgs
    Inherits MoveMediaInUserGalleryCompletedEventArgs

End Class
End Namespace
