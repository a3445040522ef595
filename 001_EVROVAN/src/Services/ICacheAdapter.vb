' Generic keyed get and set contract for a typed cache.
Namespace Services
Public Interface ICacheAdapter

	Function GetData(Of T)(ByVal key As String) As T
	Sub SetData(Of T)(ByVal key As String, ByVal value As T)

End Interface
End Namespace
