Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetMediaDataCompleted event.
''' </summary>
Public Class GetMediaDataCompletedEventArgs
    Inherits BaseCompletedEventArgs

    ''' <summary>
    ''' MediaId, LanguageId and ThumbnailSize sit beside Media so a handler can tell results apart.
    ''' </summary>
    Public Property Media As Media
    Public Property MediaId As Integer
    Public Property LanguageId As Integer
    Public Property ThumbnailSize As SearchThumbnailSize

End Class
End Namespace
