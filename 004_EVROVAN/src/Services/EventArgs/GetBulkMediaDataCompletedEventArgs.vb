Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetBulkMediaDataCompleted event.
''' </summary>
Public Class GetBulkMediaDataCompletedEventArgs
    Inherits BaseCompletedEventArgs

    Public Property Medias As IEnumerable(Of Media)
    Public Property MediaIds As IEnumerable(Of Integer)
    Public Property LanguageId As Integer
    Public Property ThumbnailSize As SearchThumbnailSize

End Class
End Namespace
