' Hands out the ApiKey as the user name, with no password, for any URI or auth type. Obsolete with
' True makes any use a compile error.
Imports System.Net

Namespace Json
<Obsolete("", True)> _
Public Class TelrolinCredential
  Implements ICredentials

  Public Property ApiKey As String

  Public Function GetCredential(uri As Uri, authType As String) As NetworkCredential Implements ICredentials.GetCredential
    Dim credential As New NetworkCredential()
    credential.UserName = ApiKey
    credential.Password = Nothing
    Return credential
  End Function

End Class
End Namespace
