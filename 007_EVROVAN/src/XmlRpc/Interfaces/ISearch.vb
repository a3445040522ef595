Imports CookComputing.XmlRpc

Namespace XmlRpc.Interfaces
''' <summary>
''' Search methods: test, account data, categories, tags, galleries, colours, countries and the media search.
''' Written from its callers in BaseService and PartnerService; the remote names follow IMediaData and IUser.
''' </summary>
<XmlRpcUrl("https://api.telrolin.com/Xmlrpc/rpc")> _
Public Interface ISearch
    Inherits ITelrolinBase

    ''' <summary>
    ''' Each remote call appears three times, as a blocking method plus a Begin/End pair bound to
    ''' the same remote name, so renaming a call means changing all three attribute strings
    ''' together. Arguments are sent by position, so their order must match what the service
    ''' expects; their names do not matter.
    ''' </summary>
    <XmlRpcMethod("xmlrpc.test")> _
    Function Test(ByVal apiKey As Authentication) As XmlRpcStruct
    ''' <summary>
    ''' BeginTest returns at once. When the reply arrives, acb is invoked, and state comes back as
    ''' AsyncState on the returned IAsyncResult.
    ''' </summary>
    <XmlRpcBegin("xmlrpc.test")> _
    Function BeginTest(ByVal apiKey As Authentication, ByVal acb As AsyncCallback, ByVal state As Object) As IAsyncResult
    ''' <summary>
    ''' Pass EndTest the IAsyncResult that BeginTest returned. It yields the same struct the
    ''' blocking Test call would.
    ''' </summary>
    <XmlRpcEnd("xmlrpc.test")> _
    Function EndTest(ByVal iasr As IAsyncResult) As XmlRpcStruct

    ''' <summary>
    ''' Like Test, this sends only the Authentication value as its single parameter.
    ''' </summary>
    <XmlRpcMethod("xmlrpc.getData")> _
    Function GetData(ByVal apiKey As Authentication) As XmlRpcStruct
    <XmlRpcBegin("xmlrpc.getData")> _
    Function BeginGetData(ByVal apiKey As Authentication, ByVal acb As AsyncCallback, ByVal state As Object) As IAsyncResult
    <XmlRpcEnd("xmlrpc.getData")> _
    Function EndGetData(ByVal iasr As IAsyncResult) As XmlRpcStruct

    ''' <summary>
    ''' GetCategories1 and GetCategories2 have the same signature and differ only in the remote
    ''' name. Swapping their attribute strings would quietly swap which list each method returns.
    ''' </summary>
    <XmlRpcMethod("xmlrpc.getCategories1")> _
    Function GetCategories1(ByVal apiKey As Authentication, ByVal language_id As Integer, ByVal id As Integer) As XmlRpcStruct
    <XmlRpcBegin("xmlrpc.getCategories1")> _
    Function BeginGetCategories1(ByVal apiKey As Authentication, ByVal language_id As Integer, ByVal id As Integer, ByVal acb As AsyncCallback, ByVal state As Object) As IAsyncResult
    <XmlRpcEnd("xmlrpc.getCategories1")> _
    Function EndGetCategories1(ByVal iasr As IAsyncResult) As XmlRpcStruct

    ''' <summary>
    ''' The compiler cannot catch a mismatched name in these pairs, because every parameter type and
    ''' the return type are identical to GetCategories1.
    ''' </summary>
    <XmlRpcMethod("xmlrpc.getCategories2")> _
    Function GetCategories2(ByVal apiKey As Authentication, ByVal language_id As Integer, ByVal id As Integer) As XmlRpcStruct
    <XmlRpcBegin("xmlrpc.getCategories2")> _
    Function BeginGetCategories2(ByVal apiKey As Authentication, ByVal language_id As Integer, ByVal id As Integer, ByVal acb As AsyncCallback, ByVal state As Object) As IAsyncResult
    <XmlRpcEnd("xmlrpc.getCategories2")> _
    Function EndGetCategories2(ByVal iasr As IAsyncResult) As XmlRpcStruct

    ''' <summary>
    ''' Tags, galleries and countries are declared as XmlRpcStruct(), so each reply must be an
    ''' XML-RPC array of structs rather than a single struct.
    ''' </summary>
    <XmlRpcMethod("xmlrpc.getTags")> _
    Function GetTags(ByVal apiKey As Authentication, ByVal language_id As Integer, ByVal type As String) As XmlRpcStruct()
    <XmlRpcBegin("xmlrpc.getTags")> _
    Function BeginGetTags(ByVal apiKey As Authentication, ByVal language_id As Integer, ByVal type As String, ByVal acb As AsyncCallback, ByVal state As Object) As IAsyncResult
    <XmlRpcEnd("xmlrpc.getTags")> _
    Function EndGetTags(ByVal iasr As IAsyncResult) As XmlRpcStruct()

    ''' <summary>
    ''' GetGalleries sends only the credentials and language_id.
    ''' </summary>
    <XmlRpcMethod("xmlrpc.getGalleries")> _
    Function GetGalleries(ByVal apiKey As Authentication, ByVal language_id As Integer) As XmlRpcStruct()
    <XmlRpcBegin("xmlrpc.getGalleries")> _
    Function BeginGetGalleries(ByVal apiKey As Authentication, ByVal language_id As Integer, ByVal acb As AsyncCallback, ByVal state As Object) As IAsyncResult
    <XmlRpcEnd("xmlrpc.getGalleries")> _
    Function EndGetGalleries(ByVal iasr As IAsyncResult) As XmlRpcStruct()

    ''' <summary>
    ''' Unlike the other lookups that take an id, GetColors sends no language_id, only the
    ''' credentials and id.
    ''' </summary>
    <XmlRpcMethod("xmlrpc.getColors")> _
    Function GetColors(ByVal apiKey As Authentication, ByVal id As Integer) As XmlRpcStruct
    <XmlRpcBegin("xmlrpc.getColors")> _
    Function BeginGetColors(ByVal apiKey As Authentication, ByVal id As Integer, ByVal acb As AsyncCallback, ByVal state As Object) As IAsyncResult
    <XmlRpcEnd("xmlrpc.getColors")> _
    Function EndGetColors(ByVal iasr As IAsyncResult) As XmlRpcStruct

    ''' <summary>
    ''' GetCountries returns an array, like GetGalleries, keyed only by language_id.
    ''' </summary>
    <XmlRpcMethod("xmlrpc.getCountries")> _
    Function GetCountries(ByVal apiKey As Authentication, ByVal language_id As Integer) As XmlRpcStruct()
    <XmlRpcBegin("xmlrpc.getCountries")> _
    Function BeginGetCountries(ByVal apiKey As Authentication, ByVal language_id As Integer, ByVal acb As AsyncCallback, ByVal state As Object) As IAsyncResult
    <XmlRpcEnd("xmlrpc.getCountries")> _
    Function EndGetCountries(ByVal iasr As IAsyncResult) As XmlRpcStruct()

    ''' <summary>
    ''' SearchResultColumns.FromEntityColumns can build result_columns, and it always places
    ''' "nb_results" first. search_request is sent as one parameter, between the credentials and the
    ''' column list.
    ''' </summary>
    <XmlRpcMethod("xmlrpc.getSearchResults")> _
    Function GetSearchResults(ByVal apiKey As Authentication, ByVal search_request As SearchRequest, ByVal result_columns As String()) As XmlRpcStruct
    <XmlRpcBegin("xmlrpc.getSearchResults")> _
    Function BeginGetSearchResults(ByVal apiKey As Authentication, ByVal search_request As SearchRequest, ByVal result_columns As String(), ByVal acb As AsyncCallback, ByVal state As Object) As IAsyncResult
    ''' <summary>
    ''' The search reply is a single struct, not an array, unlike the tag and country lookups.
    ''' </summary>
    <XmlRpcEnd("xmlrpc.getSearchResults")> _
    Function EndGetSearchResults(ByVal iasr As IAsyncResult) As XmlRpcStruct
End Interface
End Namespace
