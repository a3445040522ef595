Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetCountriesCompleted event.
''' </summary>
Public Class GetCountriesCompletedEventArgs
    Inherits BaseCompletedEventArgs

    ''' <summary>
    ''' Countries is an IEnumerable, so handlers should not assume a list type.
    ''' </summary>
    Public Property Countries As IEnumerable(Of Country)
    Public Property LanguageId As Integer

End Class
End Namespace
