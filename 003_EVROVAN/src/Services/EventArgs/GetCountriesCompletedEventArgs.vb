' Carries a Country sequence in addition to the members BaseCompletedEventArgs supplies.
Imports EVROVAN.Entities

Namespace Services.EventArgs
    Public Class GetCountriesCompletedEventArgs
        Inherits BaseCompletedEventArgs
        Public Property Countries() As IEnumerable(Of Country)
    End Class
End Namespace
