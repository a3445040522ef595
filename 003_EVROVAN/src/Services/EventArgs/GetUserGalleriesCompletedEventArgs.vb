' Carries a Gallery sequence beside the SessionId inherited from SessionIdEventArgsBase.
Imports EVROVAN.Entities

Namespace Services.EventArgs
    Public Class GetUserGalleriesCompletedEventArgs
        Inherits SessionIdEventArgsBase
        Public Property Galleries() As IEnumerable(Of Gallery)
    End Class
End Namespace
