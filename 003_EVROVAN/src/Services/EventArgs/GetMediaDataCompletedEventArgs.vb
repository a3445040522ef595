' Carries one Media entity beside the members BaseCompletedEventArgs supplies.
Imports EVROVAN.Entities

Namespace Services.EventArgs
    Public Class GetMediaDataCompletedEventArgs
        Inherits BaseCompletedEventArgs
        Public Property Media() As Media
    End Class
End Namespace
