' Carries a Gallery sequence in addition to the members BaseCompletedEventArgs supplies.
Imports EVROVAN.Entities

Namespace Services.EventArgs
    Public Class GetGalleriesCompletedEventArgs
        Inherits BaseCompletedEventArgs
        Public Property Galleries() As IEnumerable(Of Gallery)
    End Class
End Namespace
