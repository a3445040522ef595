' Typed cache contract: SetData stores a value under a string key, and GetData reads a value back
' as T.
Namespace Services
Public Interface ICacheAdapter


#Region "Methods"

    Function GetData(Of T)(ByVal key As String) As T
    Sub SetData(Of T)(ByVal key As String, ByVal value As T)

#End Region


End Interface
End Namespace
