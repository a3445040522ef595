' Declares the client-side contract for calling media-related methods on a remote XML-RPC server
' through the XML-RPC.NET library, which generates a proxy that implements the interface at run
' time. Each remote method is declared in three forms: a blocking call, two Begin overloads that
' start the same call asynchronously, and an End method that takes the IAsyncResult from Begin and
' returns the decoded reply. Every call sends an Authentication value first, followed by the
' remaining arguments in declaration order.
Imports CookComputing.XmlRpc
Namespace XmlRpc.Interfaces
    ''' <summary>
    ''' The attribute gives the endpoint the generated proxy posts to by default. The proxy's Url
    ''' property can replace it at run time without changing this declaration.
    ''' </summary>
    <XmlRpcUrl("https://api.telrolin.com/Xmlrpc/rpc")> _
         Public Interface IMediaData
        Inherits ITelrolinBase
#Region "Interfaces"
        '<Title Имя = xmlrpc.test>xmlrpc.test - Test the communication with XML-RPC server</Title>
        <XmlRpcMethod("xmlrpc.test")> _
        Function Test(apiKey As Authentication) As XmlRpcStruct
        ''' <summary>
        ''' Begin and End carry the same remote name as the blocking call, so both paths reach the
        ''' same server method. The callback and state arguments stay local and are never sent. End
        ''' must receive the IAsyncResult that its own Begin returned.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.test")> _
        Function BeginTest(apiKey As Authentication, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.test")> _
        Function BeginTest(apiKey As Authentication, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.test")> _
        Function EndTest(iasr As IAsyncResult) As XmlRpcStruct

        '<Title Имя = xmlrpc.getData >xmlrpc.getData - Get all the medias data available</Title>
        <XmlRpcMethod("xmlrpc.getData")> _
        Function GetData(apiKey As Authentication) As XmlRpcStruct
        <XmlRpcBegin("xmlrpc.getData")> _
        Function BeginGetData(apiKey As Authentication, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.getData")> _
        Function BeginGetData(apiKey As Authentication, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.getData")> _
        Function EndGetData(iasr As IAsyncResult) As XmlRpcStruct

        '<Title Имя = xmlrpc.getMediaData>xmlrpc.getMediaData - Get the data of a media</Title>
        <XmlRpcMethod("xmlrpc.getMediaData")> _
        Function GetMediaData(apiKey As Authentication, id As Integer, thumbnail_size As Integer, language_id As Integer) As XmlRpcStruct
        ''' <summary>
        ''' XML-RPC parameters are positional, so the server receives them in the order declared
        ''' here: id, thumbnail_size, language_id. GetMediaGalleries declares language_id before
        ''' thumbnail_size, so keep each list in its own order when editing.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.getMediaData")> _
        Function BeginGetMediaData(apiKey As Authentication, id As Integer, thumbnail_size As Integer, language_id As Integer, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.getMediaData")> _
        Function BeginGetMediaData(apiKey As Authentication, id As Integer, thumbnail_size As Integer, language_id As Integer, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.getMediaData")> _
        Function EndGetMediaData(iasr As IAsyncResult) As XmlRpcStruct

        '<Title Имя = xmlrpc.getMediaGalleries>xmlrpc.getMediaGalleries - List the galleries containing the specified media</Title>
        <XmlRpcMethod("xmlrpc.getMediaGalleries")> _
        Function GetMediaGalleries(apiKey As Authentication, id As Integer, language_id As Integer, thumbnail_size As Integer) As XmlRpcStruct()
        ''' <summary>
        ''' The reply is decoded as an array of structs, one per gallery. Begin, End and the
        ''' blocking form must all keep this array type, or the library throws a type mismatch while
        ''' decoding the response.
        ''' </summary>
        <XmlRpcBegin("xmlrpc.getMediaGalleries")> _
        Function BeginGetMediaGalleries(apiKey As Authentication, id As Integer, language_id As Integer, thumbnail_size As Integer, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.getMediaGalleries")> _
        Function BeginGetMediaGalleries(apiKey As Authentication, id As Integer, language_id As Integer, thumbnail_size As Integer, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.getMediaGalleries")> _
        Function EndGetMediaGalleries(iasr As IAsyncResult) As XmlRpcStruct()

        '<Title Имя = xmlrpc.getMediaComp>xmlrpc.getMediaComp - Returns a comp of the media.</Title>
        <XmlRpcMethod("xmlrpc.getMediaComp")> _
        Function GetMediaComp(apiKey As Authentication, id As Integer) As XmlRpcStruct
        <XmlRpcBegin("xmlrpc.getMediaComp")> _
        Function BeginGetMediaComp(apiKey As Authentication, id As Integer, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.getMediaComp")> _
        Function BeginGetMediaComp(apiKey As Authentication, id As Integer, acb As AsyncCallback, state As Object) As IAsyncResult
        <XmlRpcEnd("xmlrpc.getMediaComp")> _
        Function EndGetMediaComp(iasr As IAsyncResult) As XmlRpcStruct

        '<Title Имя = xmlrpc.getMedia>xmlrpc.getMedia - Purchase the media and returns it.</Title>
        <XmlRpcMethod("xmlrpc.getMedia")> _
        Function GetMedia(apiKey As Authentication, id As Integer, license_name As String) As XmlRpcStruct
        <XmlRpcBegin("xmlrpc.getMedia")> _
        Function BeginGetMedia(apiKey As Authentication, id As Integer, license_name As String, acb As AsyncCallback) As IAsyncResult
        <XmlRpcBegin("xmlrpc.getMedia")> _
        Function BeginGetMedia(apiKey As Authentication, id As Integer, license_name As String, acb As AsyncCallback, state As Object) As IAsyncResult
        ''' <summary>
        ''' End rethrows any fault or transport error raised during the call. Exceptions therefore
        ''' surface when End is called, not when Begin is called.
        ''' </summary>
        <XmlRpcEnd("xmlrpc.getMedia")> _
        Function EndGetMedia(iasr As IAsyncResult) As XmlRpcStruct


#End Region
    End Interface

End Namespace
