Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the CreateUserGalleryCompleted event.
''' </summary>
Public Class CreateUserGalleryCompletedEventArgs
    Inherits SessionIdEventArgsBase

    Public Property GalleryName As String
    ''' <summary>
    ''' GalleryId is a string, as in the other gallery arguments.
    ''' </summary>
    Public Property GalleryId As String

End Class
End Namespace
