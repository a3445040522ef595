' Carries a Color sequence beside the members BaseCompletedEventArgs supplies.
Imports EVROVAN.Entities

Namespace Services.EventArgs
    Public Class GetColorsCompletedEventArgs
        Inherits BaseCompletedEventArgs
        Public Property Colors() As IEnumerable(Of Color)
    End Class
End Namespace
