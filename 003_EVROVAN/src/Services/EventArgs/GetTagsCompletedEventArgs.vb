' Carries a Tag sequence beside the members BaseCompletedEventArgs supplies.
Imports EVROVAN.Entities

Namespace Services.EventArgs
    Public Class GetTagsCompletedEventArgs
        Inherits BaseCompletedEventArgs
        Public Property Tags() As IEnumerable(Of Tag)
    End Class
End Namespace
