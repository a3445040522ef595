Imports CookComputing.XmlRpc

Namespace XmlRpc.Interfaces
''' <summary>
''' Media methods let you to access to the Telrolin database, search media and buy a picture
''' </summary>
<XmlRpcUrlAttribute("https://api.telrolin.com/Xmlrpc/rpc")> _
Public Interface IMediaData
    Inherits ITelrolinBase


#Region "Test"
    ''' <summary>
    ''' This API method allows to test your API Key and make sure it has been successfully activated.
    ''' </summary>
    ''' <param name="apiKey">Your account API key. If you use an AuthorizationKey instance, this is equivalent to a GetData call, which extracts data from the source database.</param>
    ''' <returns>
    ''' <list type="bullet">
    '''   <item>status:XXX
    '''   It will return OK if the key is valid, NOK if the key is not valid and LIMIT if you have exceeded the number of allowed request. Then you will be banned from API for some times.</item>
    '''   <item>nb_requests_max:XXX
    '''   The maximum number of request allowed per hour for the selected type of access.</item>
    '''   <item>nb_requests_left:XXX
    '''   The number of remaining requests left for the current hour.</item>
    '''   <item>request_type:XXX
    '''   The kind of request you’ve selected (AFFILIATE or SUBSCRIPTION).</item>
    ''' </list></returns>
    <XmlRpcMethodAttribute("xmlrpc.test")> _
    Function Test(ByVal apiKey As Authentication) As XmlRpcStruct

    ''' <summary>
    ''' XML-RPC.NET pairs Begin and End with the blocking Test through the method name in the
    ''' attribute, and every call goes to the URL on the interface's XmlRpcUrl attribute. A Begin
    ''' overload takes the blocking call's parameters in the same order, then the callback and
    ''' optional state. Parameters travel by position, not by name, so reordering them changes what
    ''' the server receives.
    ''' </summary>
    <XmlRpcBeginAttribute("xmlrpc.test")> _
    Function BeginTest(ByVal apiKey As Authentication, ByVal acb As AsyncCallback) As IAsyncResult
    ''' <summary>
    ''' Sends the same remote call as the overload above. The state object is returned through the
    ''' IAsyncResult's AsyncState and is not sent to the server.
    ''' </summary>
    <XmlRpcBeginAttribute("xmlrpc.test")> _
    Function BeginTest(ByVal apiKey As Authentication, ByVal acb As AsyncCallback, ByVal state As Object) As IAsyncResult

    ''' <summary>
    ''' Pass the IAsyncResult returned by BeginTest. The result struct, or a server fault, is only
    ''' obtained by calling this.
    ''' </summary>
    <XmlRpcEndAttribute("xmlrpc.test")> _
    Function EndTest(ByVal iasr As IAsyncResult) As XmlRpcStruct

#End Region

#Region "GetData"


    ''' <summary>
    ''' This API method allows to obtain information pertaining to the allowed number of requests. The data includes:
    ''' </summary>
    ''' <param name="apiKey">Your account API key. If you use an AuthorizationKey instance, this is equivalent to a GetData call, which extracts data from the source database.</param>
    ''' <returns>
    ''' <list type="bullet">
    '''   <item>current_hour: The hour used for yor counting request. Server hour is used for counting request.</item>
    '''   <item>affiliate_request_per_hour: The number of allowed request for the “search” instruction when using the AFFILIATE level.</item>
    '''   <item>subscription_requests_per_hour: The number of allowed request for the “search” instruction when using the SUBSCRIPTION level.</item>
    '''   <item>medias_downloaded_today: This represents the total of downloaded medias since 0:00. Format is the same than the traffic summation tool.</item>
    ''' </list>
    ''' </returns>
    <XmlRpcMethodAttribute("xmlrpc.getData")> _
    Function GetData(ByVal apiKey As Authentication) As XmlRpcStruct
    ''' <summary>
    ''' The attribute name must match the one on GetData exactly, or the async path sends a
    ''' different remote call from the blocking one.
    ''' </summary>
    <XmlRpcBeginAttribute("xmlrpc.getData")> _
    Function BeginGetData(ByVal apiKey As Authentication, ByVal acb As AsyncCallback) As IAsyncResult
    <XmlRpcBeginAttribute("xmlrpc.getData")> _
    Function BeginGetData(ByVal apiKey As Authentication, ByVal acb As AsyncCallback, ByVal state As Object) As IAsyncResult
    ''' <summary>
    ''' Pass the IAsyncResult from BeginGetData. The quota struct is read here, after the request
    ''' has completed.
    ''' </summary>
    <XmlRpcEndAttribute("xmlrpc.getData")> _
    Function EndGetData(ByVal iasr As IAsyncResult) As XmlRpcStruct

#End Region

#Region "GetMediaData"


    ''' <summary>
    ''' This API method (formerly known as the readDatabaseMediaLight method) allows to obtain information pertaining to multiple pictures according to its’ ID. It is possible to obtain the information in a specific language by specifying the language ID.
    ''' </summary>
    ''' <param name="apiKey">Your account API key. If you use an AuthorizationKey instance, this is equivalent to a GetData call, which extracts data from the source database.</param>
    ''' <param name="id">The ID of the media you are looking for.</param>
    ''' <param name="language_id">This is the ID corresponding to your language of choice when searching for pictures. For example: 2 for Spanish. If not specified, media comp will be sent with the base language of the source database (1).</param>
    ''' <returns>Same answer as getMediaComp call.
    ''' </returns>
    <XmlRpcMethodAttribute("xmlrpc.getMediaData")> _
    Function GetMediaData(ByVal apiKey As Authentication, ByVal id As Integer, ByVal thumbnail_size As Integer, ByVal language_id As Integer) As XmlRpcStruct

    ''' <summary>
    ''' The order here is id, thumbnail_size, language_id. GetMediaGalleries takes language_id
    ''' before thumbnail_size. All three are Integer, so a swap compiles and sends the wrong values.
    ''' </summary>
    <XmlRpcBeginAttribute("xmlrpc.getMediaData")> _
    Function BeginGetMediaData(ByVal apiKey As Authentication, ByVal id As Integer, ByVal thumbnail_size As Integer, ByVal language_id As Integer, ByVal acb As AsyncCallback) As IAsyncResult
    ''' <summary>
    ''' Keep this overload's parameter order identical to the one above and to GetMediaData, since
    ''' position decides meaning on the wire.
    ''' </summary>
    <XmlRpcBeginAttribute("xmlrpc.getMediaData")> _
    Function BeginGetMediaData(ByVal apiKey As Authentication, ByVal id As Integer, ByVal thumbnail_size As Integer, ByVal language_id As Integer, ByVal acb As AsyncCallback, ByVal state As Object) As IAsyncResult

    ''' <summary>
    ''' Pass the IAsyncResult from BeginGetMediaData. The result is a single struct, matching the
    ''' blocking call.
    ''' </summary>
    <XmlRpcEndAttribute("xmlrpc.getMediaData")> _
    Function EndGetMediaData(ByVal iasr As IAsyncResult) As XmlRpcStruct

#End Region

#Region "getMediaGalleries"


    ''' <summary>
    ''' This API method allows to obtain galleries to which a single media belongs.
    ''' </summary>
    ''' <param name="apiKey">Your account API key. If you use an AuthorizationKey instance, this is equivalent to a GetData call, which extracts data from the source database.</param>
    ''' <param name="id">The ID of the media you are looking for.</param>
    ''' <param name="language_id">This is the ID corresponding to your language of choice when searching for pictures. For example: 2 for Spanish. If not specified, media comp will be sent with the base language of the source database (1).</param>
    ''' <param name="thumbnail_size">0 = 30 x 30 px, 1 = 110 x 110 px (default), 2 = 400 x 400 px.</param>
    ''' <returns>data array containing following informations ​​for each gallery:
    ''' <list type="bullet">
    '''   <item>
    '''     <b>id</b><br/>
    '''     ID of the gallery.
    '''   </item>
    '''   <item>
    '''     <b>parent_id</b><br/>
    '''     ID of the parent gallery.
    '''   </item>
    '''   <item>
    '''    <b>name</b><br/>
    '''    The name of the gallery.
    '''   </item>
    '''   <item>
    '''    <b>nb_medias</b><br/>
    '''    The number of medias present in the gallery.
    '''   </item>   
    '''   <item>
    '''    <b>workspace_id</b><br/>
    '''    Id of the workspace of the gallery.
    '''   </item>
    '''   <item>
    '''    <b>workspace_name</b><br/>
    '''    The name of the gallery.
    '''   </item>
    '''   <item>
    '''    <b>thumbnail_id</b><br/>
    '''    The id of the thumbnail associated to the gallery (if set).
    '''   </item>
    '''   <item>
    '''    <b>thumbnail_url</b><br/>
    '''    The url of the thumbnail associated to the gallery (if set).
    '''   </item>
    '''   <item>
    '''    <b>thumbnail_width</b><br/>
    '''    The width of the thumbnail associated to the gallery (if set).
    '''   </item>
    '''   <item>
    '''    <b>thumbnail_height</b><br/>
    '''    The height of the thumbnail associated to the gallery (if set).
    '''   </item>
    ''' </list>
    ''' </returns>
    <XmlRpcMethodAttribute("xmlrpc.getMediaGalleries")> _
    Function GetMediaGalleries(ByVal apiKey As Authentication, ByVal id As Integer, ByVal language_id As Integer, ByVal thumbnail_size As Integer) As XmlRpcStruct()

    ''' <summary>
    ''' Here language_id precedes thumbnail_size, the reverse of GetMediaData. Copying a parameter
    ''' list between the two swaps the values silently.
    ''' </summary>
    <XmlRpcBeginAttribute("xmlrpc.getMediaGalleries")> _
    Function BeginGetMediaGalleries(ByVal apiKey As Authentication, ByVal id As Integer, ByVal language_id As Integer, ByVal thumbnail_size As Integer, ByVal acb As AsyncCallback) As IAsyncResult
    ''' <summary>
    ''' Same remote call and parameter order as the overload above, with an added state object.
    ''' </summary>
    <XmlRpcBeginAttribute("xmlrpc.getMediaGalleries")> _
    Function BeginGetMediaGalleries(ByVal apiKey As Authentication, ByVal id As Integer, ByVal language_id As Integer, ByVal thumbnail_size As Integer, ByVal acb As AsyncCallback, ByVal state As Object) As IAsyncResult

    ''' <summary>
    ''' The declared type is an array of structs, one per gallery. XML-RPC.NET maps the response
    ''' onto this type, so it must match the shape the server returns.
    ''' </summary>
    <XmlRpcEndAttribute("xmlrpc.getMediaGalleries")> _
    Function EndGetMediaGalleries(ByVal iasr As IAsyncResult) As XmlRpcStruct()

#End Region

#Region "getMediaComp"

    ''' <summary>
    ''' This API method allows to obtain information pertaining to a single picture according to its’ ID.
    ''' </summary>
    ''' <param name="apiKey">Your account API key. If you use an AuthorizationKey instance, this is equivalent to a GetData call, which extracts data from the source database.</param>
    ''' <param name="id">The ID of the media you are looking for.</param>
    ''' <returns>
    ''' <list type="bullet">
    ''' <item>
    ''' <strong>id</strong><br/>
    ''' Media ID
    ''' </item>
    ''' <item>
    ''' <strong>hd_nb_pixel</strong><br/>
    ''' Number of pixels<br/>
    ''' </item>
    ''' <item>
    ''' <strong>hd_mode</strong><br/>
    ''' Colorspace (RVB / CMJN)
    ''' </item>
    ''' <item>
    ''' <strong>hd_dpi</strong><br/>
    ''' Dpi
    ''' </item>
    ''' <item>
    ''' <strong>max_length_name</strong><br/>
    ''' The longest proportion name
    ''' </item>
    ''' <item>
    ''' <strong>nb_views</strong><br/>
    ''' Number of views in SUBSCRIPTION mode
    ''' </item>
    ''' <item>
    ''' <strong>nb_downloads</strong><br/>
    ''' Number of downloads in SUBSCRIPTION mode
    ''' </item>
    ''' <item>
    ''' <strong>nb_views_aff</strong><br/>
    ''' Number of views in AFFILIATE mode
    ''' </item>
    ''' <item>
    ''' <strong>nb_download_aff</strong><br/>
    ''' Number of downloads in AFFILIATE mode
    ''' </item>
    ''' <item>
    ''' <strong>name</strong><br/>
    ''' Proportion format name
    ''' </item>
    ''' <item>
    ''' <strong>price_1credit</strong><br/>
    ''' The number of credits that the media costs
    ''' </item>
    ''' <item>
    ''' <strong>price_tax_1credit</strong><br/>
    ''' The cost of credits taxes included
    ''' </item>
    ''' <item>
    ''' <strong>idmedia</strong><br/>
    ''' Media ID
    ''' </item>
    ''' <item>
    ''' <strong>idprop</strong><br/>
    ''' Proportion Id
    ''' </item>
    ''' <item>
    ''' <strong>ordre</strong><br/>
    ''' Order of appearance in the list of proportion formats
    ''' </item>
    ''' <item>
    ''' <strong>realw</strong><br/>
    ''' Picture real width.
    ''' </item>
    ''' <item>
    ''' <strong>realh</strong><br/>
    ''' Picture real height.
    ''' </item>
    ''' <item>
    ''' <strong>price_1</strong><br/>
    ''' The number of credits that the media costs
    ''' </item>
    ''' <item>
    ''' <strong>price_tax_1</strong><br/>
    ''' The cost of credits taxes included
    ''' </item>
    ''' <item>
    ''' <strong>size</strong><br/>
    ''' Price or status symbol
    ''' </item>
    ''' <item>
    ''' <strong>pixwidth</strong><br/>
    ''' Picture width in pixels
    ''' </item>
    ''' <item>
    ''' <strong>free</strong><br/>
    ''' Value for identifying the free pictures. If Free = 1 then the picture is free.
    ''' </item>
    ''' <item>
    ''' <strong>max_tax</strong><br/>
    ''' The percentage of tax for media download. <br/>
    ''' Please note: Once a media is purchased, APIs do not require rates.
    ''' </item>
    ''' </list>
    ''' </returns>
    <XmlRpcMethodAttribute("xmlrpc.getMediaComp")> _
    Function GetMediaComp(ByVal apiKey As Authentication, ByVal id As Integer) As XmlRpcStruct

    ''' <summary>
    ''' Only the key and the media id are sent. This call has no size or language parameter, unlike
    ''' GetMediaData.
    ''' </summary>
    <XmlRpcBeginAttribute("xmlrpc.getMediaComp")> _
    Function BeginGetMediaComp(ByVal apiKey As Authentication, ByVal id As Integer, ByVal acb As AsyncCallback) As IAsyncResult
    <XmlRpcBeginAttribute("xmlrpc.getMediaComp")> _
    Function BeginGetMediaComp(ByVal apiKey As Authentication, ByVal id As Integer, ByVal acb As AsyncCallback, ByVal state As Object) As IAsyncResult

    ''' <summary>
    ''' Pass the IAsyncResult from BeginGetMediaComp. The result is a single struct.
    ''' </summary>
    <XmlRpcEndAttribute("xmlrpc.getMediaComp")> _
    Function EndGetMediaComp(ByVal iasr As IAsyncResult) As XmlRpcStruct

#End Region

#Region "GetMedia"

    ''' <summary>
    ''' This API method allows to directly download a media for a specific license. A media download is counted with this API instruction.
    ''' </summary>
    ''' <param name="apiKey">Your account API key. If you use an AuthorizationKey instance, this is equivalent to getData, which extracts data from the source database.</param>
    ''' <param name="id">ID of the media to download.</param>
    ''' <param name="license_name">Name of the license used to download the media.</param>
    ''' <returns> 
    ''' <list type="bullet">
    ''' <item>url - URL download. The phrase ‘&amp;transaction_id=XXX’ must be appended to this address for a download
    ''' Return array element, containing the following sub-structure information:</item>
    ''' <item>licence - is the same than the name of the license parameter you sent.</item>
    ''' <item>id - media ID</item>
    ''' <item>size - media format (in pixels)</item>
    ''' <item>transaction_id - Transaction ID You must store this information to ensure that a valid API license is being used.
    ''' </item>
    ''' </list>
    ''' </returns>
    <XmlRpcMethodAttribute("xmlrpc.getMedia")> _
    Function GetMedia(ByVal apiKey As Authentication, ByVal id As Integer, ByVal license_name As String) As XmlRpcStruct

    ''' <summary>
    ''' Each completed call counts a download for the given license. A retry after a timeout or
    ''' failure can therefore count the download again.
    ''' </summary>
    <XmlRpcBeginAttribute("xmlrpc.getMedia")> _
    Function BeginGetMedia(ByVal apiKey As Authentication, ByVal id As Integer, ByVal license_name As String, ByVal acb As AsyncCallback) As IAsyncResult
    ''' <summary>
    ''' Same remote call and parameter order as the overload above, with an added state object.
    ''' </summary>
    <XmlRpcBeginAttribute("xmlrpc.getMedia")> _
    Function BeginGetMedia(ByVal apiKey As Authentication, ByVal id As Integer, ByVal license_name As String, ByVal acb As AsyncCallback, ByVal state As Object) As IAsyncResult

    ''' <summary>
    ''' Pass the IAsyncResult from BeginGetMedia. The returned struct carries both url and
    ''' transaction_id, so keep them together from a single call.
    ''' </summary>
    <XmlRpcEndAttribute("xmlrpc.getMedia")> _
    Function EndGetMedia(ByVal iasr As IAsyncResult) As XmlRpcStruct
#End Region
End Interface

End Namespace
