' Carries one UserData beside the SessionId inherited from SessionIdEventArgsBase.
Imports EVROVAN.Entities

Namespace Services.EventArgs
    Public Class GetUserDataCompletedEventArgs
        Inherits SessionIdEventArgsBase
        Public Property UserData() As UserData
    End Class
End Namespace
