' Holds a session identifier and treats the user as logged in whenever that identifier is neither
' Nothing nor empty.
Imports EVROVAN.Services.Interfaces

Namespace Services.Implementations

    Public Class Session
        Implements IUserSession

        Public Function IsLogged() As Boolean Implements IUserSession.IsLogged
            Return Not String.IsNullOrEmpty(SessionId)
        End Function

        Public Property SessionId As String Implements IUserSession.SessionId

    End Class

End Namespace
