' Adds typed lookups to a string-keyed dictionary of parsed JSON values. GetValue casts a stored
' value or returns a default, and ContainsOneOfKey checks a set of keys.
Namespace Json
Public Class JsonObject
  Inherits Dictionary(Of String, Object)

  Public Function GetValue(Of T)(key As String, Optional defaultValue As T = Nothing) As T
    Dim result As T = defaultValue

    If ContainsKey(key) Then
      result = CType(Me(key), T)
    End If

    Return result
  End Function

  Public Function ContainsOneOfKey(keys As IEnumerable(Of String)) As Boolean
    Dim foundKeys As IEnumerable(Of String) = From k In keys
                                              Where ContainsKey(k)
                                              Select k

    ' Any stops at the first key found, and an empty key list gives False.
    Return foundKeys.Any()
  End Function

End Class
End Namespace
