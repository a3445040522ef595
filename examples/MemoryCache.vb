Imports EVROVAN.Services

''' <summary>The caller's cache of the examples: a dictionary in memory.</summary>
Public Class MemoryCache
    Implements ICacheAdapter
    ''' <summary>
    ''' A concurrent dictionary, because Completed handlers may read and write it from other threads
    ''' at once.
    ''' </summary>
    Private ReadOnly _Items As New Concurrent.ConcurrentDictionary(Of String, Object)

    Public Function GetData(Of T)(key As String) As T Implements ICacheAdapter.GetData
        Dim value As Object = Nothing
        ' A missing key gives Nothing, which is the default of T. A value stored under another
        ' type makes CType throw.
        Return If(_Items.TryGetValue(key, value), CType(value, T), Nothing)
    End Function

    Public Sub SetData(Of T)(key As String, value As T) Implements ICacheAdapter.SetData
        ' The indexer adds or overwrites, so a repeated key keeps its last value.
        _Items(key) = value
    End Sub
End Class
