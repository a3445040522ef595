Imports EVROVAN.Entities
Imports EVROVAN.Services.EventArgs

Namespace Services.Interfaces
    ''' <summary>
    ''' Contract for a service that checks an API key and fetches account download data. Each call
    ''' can run synchronously, or start asynchronously and report back through its Completed event.
    ''' </summary>
    Public Interface IBaseService
        ''' <summary>
        ''' Optional cache of recent results. The XML-RPC implementation accepts only a non-null
        ''' adapter and skips caching while none is set.
        ''' </summary>
        Property CacheAdapter() As ICacheAdapter
        ''' <summary> Api Key of client </summary>
        Property ApiKey() As String

        ''' <summary> Check if Api Key is valid</summary>
        ''' <returns>Return True if Api key is valid otherwise False</returns>
        Function Test() As Boolean

        ''' <summary> Check asynchronously if Api Key is valid</summary>
        Sub TestAsync(ByVal userState As Object)

        ''' <summary> Raised when a TestAsync operation completes.</summary>
        Event TestCompleted As TestCompletedEventHandler
        ''' <summary>Represents the method that will handle the TestCompleted event of classe that implement IBaseService interface.</summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">An TestCompletedEventArgs that contains the up informations.</param>
        Delegate Sub TestCompletedEventHandler(ByVal sender As Object, ByVal e As TestCompletedEventArgs)

        ''' <summary>Retrieve information about client downloads</summary>
        ''' <returns>Download Information</returns>
        Function GetData() As TelrolinData

        ''' <summary>Retrieve information asynchronously about client downloads</summary>
        Sub GetDataAsync(ByVal userState As Object)

        ''' <summary> Raised when a GetDataAsync operation completes.</summary>
        Event GetDataCompleted As GetDataCompletedEventHandler
        ''' <summary>Represents the method that will handle the GetDataCompleted event of classes that implement IBaseService interface.</summary>
        ''' <param name="sender">The source of the event.</param>
        ''' <param name="e">An GetDataCompletedEventArgs that contains the up informations.</param>
        Delegate Sub GetDataCompletedEventHandler(ByVal sender As Object, ByVal e As GetDataCompletedEventArgs)
    End Interface
End Namespace
