Namespace Services.Interfaces
''' <summary>
''' Defines the user session informations and operations
''' </summary>
Public Interface IUserSession
    ''' <summary>
    ''' Read-write String, the same type as every sessionId parameter in IPartnerService.
    ''' </summary>
    Property SessionId() As String
    Function IsLogged() As Boolean
End Interface
End Namespace
