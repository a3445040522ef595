Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetMediaGalleriesCompleted event.
''' </summary>
Public Class GetMediaGalleriesCompletedEventArgs
    Inherits BaseCompletedEventArgs

    ''' <summary>
    ''' MediaId, language and thumbnail size travel with Galleries so a handler can match
    ''' overlapping results.
    ''' </summary>
    Public Property MediaId As Integer
    Public Property Galleries As IEnumerable(Of Gallery)
    Public Property LanguageId As Integer
    Public Property ThumbnailSize As SearchThumbnailSize

End Class
End Namespace
