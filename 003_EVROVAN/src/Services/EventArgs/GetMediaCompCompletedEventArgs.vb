' Pairs an integer MediaId with one Entities.Image, plus the members BaseCompletedEventArgs
' supplies.
Namespace Services.EventArgs
    Public Class GetMediaCompCompletedEventArgs
        Inherits BaseCompletedEventArgs
        Public Property MediaId() As Integer
        Public Property Image() As Entities.Image
    End Class
End Namespace
