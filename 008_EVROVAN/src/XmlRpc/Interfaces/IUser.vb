' Declares the user-account side of the same XML-RPC client contract; the XML-RPC.NET proxy
' generator turns each declaration into an HTTP request to the remote method named in its
' attribute. The calls fall into three groups: login and logout; reads of account data, statistics
' and galleries; and edits that create, delete, fill and reorder galleries. Every method declared
' after LoginUser takes a sessionId string right after the Authentication value, so those calls
' share one session value. Each remote method has a blocking form plus Begin and End forms, and
' arguments are sent positionally in the order declared.
Imports CookComputing.XmlRpc

Namespace XmlRpc.Interfaces
    ''' <summary>
    ''' The default endpoint is the same as in IMediaData. Each interface yields its own proxy type,
    ''' but both address the same server unless Url is changed.
    ''' </summary>
    <XmlRpcUrl("https://api.telrolin.com/Xmlrpc/rpc")> _
    Public Interface IUser
        Inherits ITelrolinBase

#Region "Interfaces"

        '<Title Имя = xmlrpc.test>xmlrpc.test - Test the communication with XML-RPC server</Title>
        <XmlRpcMethod("xmlrpc.test")> _
        Function Test(apiKey As Authentication) As XmlRpcStruct
        ''' <summary>
        ''' Test and GetData repeat the declarations in IMediaData under the same remote names.
        ''' Either proxy can therefore run these calls without creating the other.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.test")> _
        Function BeginTest(apiKey As Authentication, acb As AsyncCallback) As IAsyncResult
        ''' <summary>
        ''' The state overload hands an object back through IAsyncResult.AsyncState to the callback.
        ''' It is never sent to the server.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.test")> _
        Function BeginTest(apiKey As Authentication, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.test")> _
        Function EndTest(iasr As IAsyncResult) As XmlRpcStruct

        '<Title Имя = xmlrpc.getData>xmlrpc.getData - Get all the medias data available</Title>
        <XmlRpcMethod("xmlrpc.getData")> _
       Function GetData(apiKey As Authentication) As XmlRpcStruct
        <XmlRpcBegin("xmlrpc.getData")> _
        Function BeginGetData(apiKey As Authentication, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.getData")> _
        Function BeginGetData(apiKey As Authentication, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.getData")> _
        Function EndGetData(iasr As IAsyncResult) As XmlRpcStruct

        '<Title Имя = xmlrpc.loginUser >xmlrpc.loginUser - User login</Title>
        <XmlRpcMethod("xmlrpc.loginUser")> _
        Function LoginUser(apiKey As Authentication, login As String, pass As String) As XmlRpcStruct
        ''' <summary>
        ''' login and pass go out as XML-RPC string parameters, in that order, after the key.
        ''' Nothing here checks them, so swapped arguments are sent as given.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.loginUser")> _
        Function BeginLoginUser(apiKey As Authentication, login As String, pass As String, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.loginUser")> _
        Function BeginLoginUser(apiKey As Authentication, login As String, pass As String, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.loginUser")> _
        Function EndLoginUser(iasr As IAsyncResult) As XmlRpcStruct

        '<Title Имя = xmlrpc.logoutUser >xmlrpc.logoutUser - Logout of the API</Title>
        <XmlRpcMethod("xmlrpc.logoutUser")> _
        Function LogoutUser(apiKey As Authentication, sessionId As String) As XmlRpcStruct
        ''' <summary>
        ''' LogoutUser sends only the key and sessionId. It expects the same sessionId string that
        ''' the other session-based calls below send.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.logoutUser")> _
        Function BeginLogoutUser(apiKey As Authentication, sessionId As String, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.logoutUser")> _
        Function BeginLogoutUser(apiKey As Authentication, sessionId As String, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.logoutUser")> _
        Function EndLogoutUser(iasr As IAsyncResult) As XmlRpcStruct

        '<Title Имя = xmlrpc.getUserData>xmlrpc.getUserData - Get the data of the user</Title>
        <XmlRpcMethod("xmlrpc.getUserData")> _
        Function GetUserData(apiKey As Authentication, sessionId As String) As XmlRpcStruct
        ''' <summary>
        ''' GetUserData and GetUserStats each send only the key and sessionId and return one struct.
        ''' No member names are declared for that struct, so callers read its values by key.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.getUserData")> _
        Function BeginGetUserData(apiKey As Authentication, sessionId As String, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.getUserData")> _
        Function BeginGetUserData(apiKey As Authentication, sessionId As String, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.getUserData")> _
        Function EndGetUserData(iasr As IAsyncResult) As XmlRpcStruct

        '<Title Имя = xmlrpc.getUserStats>xmlrpc.getUserStats - Get the anonymous stats of the user</Title>
        <XmlRpcMethod("xmlrpc.getUserStats")> _
        Function GetUserStats(apiKey As Authentication, sessionId As String) As XmlRpcStruct
        <XmlRpcBegin("xmlrpc.getUserStats")> _
        Function BeginGetUserStats(apiKey As Authentication, sessionId As String, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.getUserStats")> _
        Function BeginGetUserStats(apiKey As Authentication, sessionId As String, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.getUserStats")> _
        Function EndGetUserStats(iasr As IAsyncResult) As XmlRpcStruct

        '<Title Имя = xmlrpc.getUserGalleries>xmlrpc.getUserGalleries - List all galleries of the user</Title>
        <XmlRpcMethod("xmlrpc.getUserGalleries")> _
        Function GetUserGalleries(apiKey As Authentication, sessionId As String) As XmlRpcStruct()
        ''' <summary>
        ''' The galleries come back as an array of structs, one element per gallery. An empty
        ''' XML-RPC array decodes to a zero-length array rather than Nothing.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.getUserGalleries")> _
        Function BeginGetUserGalleries(apiKey As Authentication, sessionId As String, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.getUserGalleries")> _
        Function BeginGetUserGalleries(apiKey As Authentication, sessionId As String, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.getUserGalleries")> _
        Function EndGetUserGalleries(iasr As IAsyncResult) As XmlRpcStruct()

        '<Title Имя = xmlrpc.getUserGalleryMedias>xmlrpc.getUserGalleryMedias - List the medias of a specific gallery</Title>
        <XmlRpcMethod("xmlrpc.getUserGalleryMedias")> _
        Function GetUserGalleryMedias(apiKey As Authentication, sessionId As String, page As Integer, nb_per_page As Integer, thumbnail_size As Integer, id As String, detail_level As Integer) As XmlRpcStruct
        ''' <summary>
        ''' Arguments are sent as sessionId, page, nb_per_page, thumbnail_size, id, detail_level.
        ''' Here id is a String, whereas the id parameters in IMediaData are Integer.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.getUserGalleryMedias")> _
        Function BeginGetUserGalleryMedias(apiKey As Authentication, sessionId As String, page As Integer, nb_per_page As Integer, thumbnail_size As Integer, id As String, detail_level As Integer, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.getUserGalleryMedias")> _
        Function BeginGetUserGalleryMedias(apiKey As Authentication, sessionId As String, page As Integer, nb_per_page As Integer, thumbnail_size As Integer, id As String, detail_level As Integer, acb As AsyncCallback, state As Object) As IAsyncResult
        ''' <summary>
        ''' The blocking form returns XmlRpcStruct, but this End returns Object. The async result is
        ''' therefore whatever the library decoded from the reply, and the caller must cast it
        ''' before reading members.
        ''' </summary>
        <XmlRpcEnd("xmlrpc.getUserGalleryMedias")> _
        Function EndGetUserGalleryMedias(iasr As IAsyncResult) As Object

        '<Title Имя = xmlrpc.createUserGallery>xmlrpc.createUserGallery - Create a new gallery / collection of the user</Title>
        <XmlRpcMethod("xmlrpc.createUserGallery")> _
        Function CreateUserGallery(apiKey As Authentication, sessionId As String, name As String) As XmlRpcStruct
        ''' <summary>
        ''' CreateUserGallery sends name as its only input besides the key and session. The reply
        ''' struct is returned as is, with no typed mapping.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.createUserGallery")> _
        Function BeginCreateUserGallery(apiKey As Authentication, sessionId As String, name As String, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.createUserGallery")> _
        Function BeginCreateUserGallery(apiKey As Authentication, sessionId As String, name As String, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.createUserGallery")> _
        Function EndCreateUserGallery(iasr As IAsyncResult) As XmlRpcStruct

        '<Title Имя = xmlrpc.deleteUserGallery>xmlrpc.deleteUserGallery - Delete a user gallery</Title>
        <XmlRpcMethod("xmlrpc.deleteUserGallery")> _
        Function DeleteUserGallery(apiKey As Authentication, sessionId As String, id As String) As XmlRpcStruct
        ''' <summary>
        ''' DeleteUserGallery takes id as a String, matching the id parameter of the add, remove and
        ''' move calls below.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.deleteUserGallery")> _
        Function BeginDeleteUserGallery(apiKey As Authentication, sessionId As String, id As String, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.deleteUserGallery")> _
        Function BeginDeleteUserGallery(apiKey As Authentication, sessionId As String, id As String, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.deleteUserGallery")> _
        Function EndDeleteUserGallery(iasr As IAsyncResult) As XmlRpcStruct

        '<Title Имя = xmlrpc.addToUserGallery>xmlrpc.addToUserGallery - Add a media to a gallery</Title>
        <XmlRpcMethod("xmlrpc.addToUserGallery")> _
        Function AddToUserGallery(apiKey As Authentication, sessionId As String, content_id As Integer, id As String) As XmlRpcStruct
        ''' <summary>
        ''' The add, remove and three move calls share one argument layout: sessionId, then
        ''' content_id as Integer, then id as String. A caller can build the content_id and id pair
        ''' once and reuse it across these calls.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.addToUserGallery")> _
        Function BeginAddToUserGallery(apiKey As Authentication, sessionId As String, content_id As Integer, id As String, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.addToUserGallery")> _
        Function BeginAddToUserGallery(apiKey As Authentication, sessionId As String, content_id As Integer, id As String, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.addToUserGallery")> _
        Function EndAddToUserGallery(iasr As IAsyncResult) As XmlRpcStruct

        '<Title Имя = xmlrpc.removeFromUserGallery>xmlrpc.removeFromUserGallery - Remove a media from a gallery</Title>
        <XmlRpcMethod("xmlrpc.removeFromUserGallery")> _
        Function RemoveFromUserGallery(apiKey As Authentication, sessionId As String, content_id As Integer, id As String) As XmlRpcStruct
        <XmlRpcBegin("xmlrpc.removeFromUserGallery")> _
        Function BeginRemoveFromUserGallery(apiKey As Authentication, sessionId As String, content_id As Integer, id As String, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.removeFromUserGallery")> _
        Function BeginRemoveFromUserGallery(apiKey As Authentication, sessionId As String, content_id As Integer, id As String, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.removeFromUserGallery")> _
        Function EndRemoveFromUserGallery(iasr As IAsyncResult) As XmlRpcStruct

        '<Title Имя = xmlrpc.getUserAdvancedStats>xmlrpc.getUserAdvancedStats - Get the user statistics</Title>
        <XmlRpcMethod("xmlrpc.getUserAdvancedStats")> _
        Function GetUserAdvancedStats(apiKey As Authentication, sessionId As String, type As String, time_range As String, easy_date_period As String) As XmlRpcStruct
        ''' <summary>
        ''' Both blocking methods map to xmlrpc.getUserAdvancedStats. The library sends only the
        ''' declared parameters, so GetUserAdvancedStats sends five values and
        ''' GetUserAdvancedStatsByDates sends seven. The extra two are start_date and end_date,
        ''' appended as strings after easy_date_period.
        ''' </summary>
        <XmlRpcMethod("xmlrpc.getUserAdvancedStats")> _
        Function GetUserAdvancedStatsByDates(apiKey As Authentication, sessionId As String, type As String, time_range As String, easy_date_period As String, start_date As String, end_date As String) As XmlRpcStruct
        <XmlRpcBegin("xmlrpc.getUserAdvancedStats")> _
        Function BeginGetUserAdvancedStats(apiKey As Authentication, sessionId As String, type As String, time_range As String, easy_date_period As String, acb As AsyncCallback) As IAsyncResult
        ''' <summary>
        ''' The dates are plain String parameters, so no date formatting is applied here. The
        ''' caller's text is sent exactly as passed.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.getUserAdvancedStats")> _
        Function BeginGetUserAdvancedStatsByDates(apiKey As Authentication, sessionId As String, type As String, time_range As String, easy_date_period As String, start_date As String, end_date As String, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.getUserAdvancedStats")> _
        Function BeginGetUserAdvancedStats(apiKey As Authentication, sessionId As String, type As String, time_range As String, easy_date_period As String, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcBegin("xmlrpc.getUserAdvancedStats")> _
        Function BeginGetUserAdvancedStatsByDates(apiKey As Authentication, sessionId As String, type As String, time_range As String, easy_date_period As String, start_date As String, end_date As String, acb As AsyncCallback, state As Object) As IAsyncResult
        ''' <summary>
        ''' One End serves all four Begin overloads because they share the remote name and result
        ''' type. Pass it the IAsyncResult from whichever Begin started the call.
        ''' </summary>
        <XmlRpcEnd("xmlrpc.getUserAdvancedStats")> _
        Function EndGetUserAdvancedStats(iasr As IAsyncResult) As XmlRpcStruct

        '<Title Имя = xmlrpc.moveUpMediaInUserGallery>xmlrpc.moveUpMediaInUserGallery - Move a media up in a gallery</Title>
        <XmlRpcMethod("xmlrpc.moveUpMediaInUserGallery")> _
        Sub MoveUpMediaInUserGallery(apiKey As Authentication, sessionId As String, content_id As Integer, id As String)
        ''' <summary>
        ''' The move calls are declared as Sub, so the proxy returns no value to the caller. A
        ''' server fault still surfaces as an exception.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.moveUpMediaInUserGallery")> _
        Function BeginMoveUpMediaInUserGallery(apiKey As Authentication, sessionId As String, content_id As Integer, id As String, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.moveUpMediaInUserGallery")> _
        Function BeginMoveUpMediaInUserGallery(apiKey As Authentication, sessionId As String, content_id As Integer, id As String, acb As AsyncCallback, state As Object) As IAsyncResult
        ''' <summary>
        ''' EndMoveUpMediaInUserGallery returns nothing, but it still completes the call and
        ''' rethrows any fault. Calling it is the only way on the async path to learn whether the
        ''' move failed.
        ''' </summary>
        <XmlRpcEnd("xmlrpc.moveUpMediaInUserGallery")> _
        Sub EndMoveUpMediaInUserGallery(iasr As IAsyncResult)

        '<Title Имя = xmlrpc.moveDownMediaInUserGallery>xmlrpc.moveDownMediaInUserGallery - Move a media down in a gallery</Title>
        <XmlRpcMethod("xmlrpc.moveDownMediaInUserGallery")> _
        Sub MoveDownMediaInUserGallery(apiKey As Authentication, sessionId As String, content_id As Integer, id As String)
        ''' <summary>
        ''' The argument layout matches MoveUpMediaInUserGallery, and only the remote method name
        ''' differs.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.moveDownMediaInUserGallery")> _
        Function BeginMoveDownMediaInUserGallery(apiKey As Authentication, sessionId As String, content_id As Integer, id As String, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.moveDownMediaInUserGallery")> _
        Function BeginMoveDownMediaInUserGallery(apiKey As Authentication, sessionId As String, content_id As Integer, id As String, acb As AsyncCallback, state As Object) As IAsyncResult
        ''' <summary>
        ''' As with the other move calls, End only completes the request and rethrows failures.
        ''' </summary>
        <XmlRpcEnd("xmlrpc.moveDownMediaInUserGallery")> _
        Sub EndMoveDownMediaInUserGallery(iasr As IAsyncResult)

        '<Title Имя = xmlrpc.moveMediaToTopInUserGallery>xmlrpc.moveMediaToTopInUserGallery - Move a media to the top of a gallery</Title>
        <XmlRpcMethod("xmlrpc.moveMediaToTopInUserGallery")> _
        Sub MoveMediaToTopInUserGallery(apiKey As Authentication, sessionId As String, content_id As Integer, id As String)
        ''' <summary>
        ''' moveMediaToTopInUserGallery uses the same four arguments as the up and down calls. Only
        ''' the remote method name differs.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.moveMediaToTopInUserGallery")> _
        Function BeginMoveMediaToTopInUserGallery(apiKey As Authentication, sessionId As String, content_id As Integer, id As String, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.moveMediaToTopInUserGallery")> _
        Function BeginMoveMediaToTopInUserGallery(apiKey As Authentication, sessionId As String, content_id As Integer, id As String, acb As AsyncCallback, state As Object) As IAsyncResult
        ''' <summary>
        ''' The call completes without a value, and errors appear only when this End is called.
        ''' </summary>
        <XmlRpcEnd("xmlrpc.moveMediaToTopInUserGallery")> _
        Sub EndMoveMediaToTopInUserGallery(iasr As IAsyncResult)

#End Region

    End Interface
End Namespace
