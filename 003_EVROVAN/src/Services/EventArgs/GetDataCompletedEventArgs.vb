' Carries one TelrolinData object beside the members BaseCompletedEventArgs supplies.
Imports EVROVAN.Entities

Namespace Services.EventArgs
    Public Class GetDataCompletedEventArgs
        Inherits BaseCompletedEventArgs
        Public Property TelrolinData() As TelrolinData
    End Class
End Namespace
