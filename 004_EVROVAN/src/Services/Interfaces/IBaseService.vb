Imports EVROVAN.Entities

Namespace Services.Interfaces
''' <summary>
''' Interface defines the basic contract for EVROVAN services
''' </summary>
Public Interface IBaseService
    ''' <summary>
    ''' Test the connection with the web service and, to check the partner ID
    ''' used for login.
    ''' Success check in the TelrolinData.ErrorCode property
    ''' </summary>
    ''' <remarks>
    ''' This function does not require to be login to the service. You can test the web service simply by opening a connection to https://ws.telrolin.com/REST?method=Test
    ''' As long as you do not set the partner ID, the authentication is considered as wrong.
    ''' </remarks>
    Function Test() As Boolean
    ''' <summary>
    ''' Returns no value, so the test result must be read from TestCompleted; userState is handed in
    ''' with the call so a handler can tell overlapping tests apart.
    ''' </summary>
    Sub TestAsync(ByVal userState As Object)
    Event TestCompleted(ByVal sender As Object, ByVal e As EventArgs.TestCompletedEventArgs)

    ''' <summary>
    ''' Requires a TelrolinData object to be submitted as a parameter of the function. The
    ''' object contains a search of varying sophistication. This function can also change the
    ''' overall number of matches using TelrolinData. The webservice returns the result of the
    ''' search, and optionally, additional information. This additional information depends on the
    ''' main information that is selected by the user, and can thus display details of licensing
    ''' priced for example, or can be extended to display related information like global download
    ''' related to or sales of the subscription as well or ranking photos searched.
    ''' </summary>
    ''' <remarks>
    ''' Telrolin webservice proposes REST interface to get data
    ''' from the server. As a developer, we are concerned with the two following functions:
    ''' Xml reader: uses the XML format, develop an XML tree and enables to browse through it
    ''' Serialized Stream: communicate with the request proxies in C# or VB.NET
    ''' </remarks>
    Function GetData() As TelrolinData
    ''' <summary>
    ''' The asynchronous form of GetData, for callers that must not block; its result comes only
    ''' through GetDataCompleted.
    ''' </summary>
    Sub GetDataAsync(ByVal userState As Object)
    Event GetDataCompleted(ByVal sender As Object, ByVal e As EventArgs.GetDataCompletedEventArgs)

End Interface
End Namespace
