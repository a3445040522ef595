' Pairs an integer MediaId with a Gallery sequence, on top of the members BaseCompletedEventArgs
' supplies.
Imports EVROVAN.Entities

Namespace Services.EventArgs
    Public Class GetMediaGalleriesCompletedEventArgs
        Inherits BaseCompletedEventArgs
        Public Property MediaId() As Integer
        Public Property Galleries() As IEnumerable(Of Gallery)
    End Class
End Namespace
