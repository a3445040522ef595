' Session contract that exposes a readable and writable session id string and a logged-in check.
Namespace Services
Public Interface IUserSession

#Region "Methods"

    Property SessionId() As String
    Function IsLogged() As Boolean

#End Region
End Interface
End Namespace
