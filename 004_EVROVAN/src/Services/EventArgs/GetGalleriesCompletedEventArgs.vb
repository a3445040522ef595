Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetGalleriesCompleted event.
''' </summary>
Public Class GetGalleriesCompletedEventArgs
    Inherits BaseCompletedEventArgs

    ''' <summary>
    ''' Galleries is an IEnumerable; handlers should not assume indexing or a count.
    ''' </summary>
    Public Property Galleries As IEnumerable(Of Gallery)
    Public Property LanguageId As Integer

End Class
End Namespace
