Namespace Services
''' <summary>
''' Defines the method used to read and writes in the cache
''' </summary>
Public Interface ICacheAdapter
    ''' <summary>
    ''' Gets data from cache
    ''' </summary>
    ''' <typeparam name="T">Type of returned object</typeparam>
    ''' <param name="key">Indicates the object's key</param>
    ''' <returns>Returns the cache object</returns>
    Function GetData(Of T)(ByVal key As String) As T

    ''' <summary>
    ''' Puts data in the cache
    ''' </summary>
    ''' <typeparam name="T">Type of the object in cache</typeparam>
    ''' <param name="key">Key to store the object in cache</param>
    ''' <param name="value">Object to store in cache</param>
    Sub SetData(Of T)(ByVal key As String, ByVal value As T)
End Interface
End Namespace
