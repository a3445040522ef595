' Session contract: a settable SessionId string and an IsLogged check.
Namespace Services.Interfaces
Public Interface IUserSession

	Property SessionId() As String

	Function IsLogged() As Boolean

End Interface
End Namespace
