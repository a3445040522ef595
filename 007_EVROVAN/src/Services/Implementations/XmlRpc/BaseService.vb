' Base class for XML-RPC clients. A shared constructor sets up the AutoMapper maps once, and every
' instance constructor builds the search proxy against the configured URL. Setting ApiKey creates
' the Authentication object that is passed on each remote call and used as the cache argument.
' Synchronous calls go through ExecuteQuery: it checks the cache, calls the proxy only on a miss,
' maps the returned struct and stores the mapped result. Each asynchronous call pairs a Begin call
' with a callback that calls End and reports the outcome through a Completed event. It does not
' return a value or throw.
Imports System.Diagnostics.Contracts
Imports AutoMapper
Imports CookComputing.XmlRpc
Imports EVROVAN.Entities
Imports EVROVAN.Exceptions
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.Utilities
Imports EVROVAN.XmlRpc
Imports EVROVAN.XmlRpc.Interfaces

Namespace Services.Implementations.XmlRpc
    ''' <summary>
    ''' Base for XML-RPC services. It holds the key and the optional cache. On synchronous calls it
    ''' turns server faults into TelrolinException, and on asynchronous calls into event Error
    ''' values.
    ''' </summary>
    Public MustInherit Class BaseService
        Implements IBaseService

#Region " Constructors "
        ''' <summary>Initialize the class to work with Xml-Rpc structure</summary>
        Shared Sub New()
            ' Runs once per type before the first instance is created, so the maps used by
            ' CreateException, ExecuteQuery and the callbacks exist before any call is made.
            BaseServiceMapping.DefineMapping()
        End Sub

        ''' <summary>
        ''' With no key set, Authentication stays Nothing, so ApiKey returns Nothing and Nothing is
        ''' sent as the authentication argument.
        ''' </summary>
        Public Sub New()
            SearchProxy = CreateProxy(Of ISearch)()
        End Sub

        Public Sub New(ByVal cacheAdapter As ICacheAdapter)
            ' Assigning through the property runs the setter's non-null contract instead of
            ' writing the field directly.
            MyClass.CacheAdapter = cacheAdapter
            SearchProxy = CreateProxy(Of ISearch)()
        End Sub

        Public Sub New(ByVal apiKey As String, ByVal cacheAdapter As ICacheAdapter)
            MyClass.ApiKey = apiKey
            SearchProxy = CreateProxy(Of ISearch)()
            MyClass.CacheAdapter = cacheAdapter
        End Sub

        Public Sub New(ByVal apiKey As String)
            MyClass.ApiKey = apiKey
            SearchProxy = CreateProxy(Of ISearch)()
        End Sub
#End Region

#Region " Methods and Properties "
#Region " Cache Manage "
        ''' <summary>
        ''' Nothing means caching is off: GetResultFromCache and SetResultInCache both skip their
        ''' work when no adapter is set.
        ''' </summary>
        Private _CacheAdapter As ICacheAdapter
        ''' <summary>Cache to store recent results and call function only when is needed </summary>
        Property CacheAdapter() As ICacheAdapter Implements IBaseService.CacheAdapter
            Get
                Return _CacheAdapter
            End Get
            Set(ByVal value As ICacheAdapter)
                Contract.Requires(Of ArgumentNullException)(value IsNot Nothing, "CacheAdapter must be not null!")

                _CacheAdapter = value
            End Set
        End Property
#End Region

#Region " Authentication Manage "
        ''' <summary>
        ''' Passed as the first argument of every proxy call and as the only cache argument, so
        ''' cached results are tied to this object.
        ''' </summary>
        Protected Authentication As Authentication

        Private _ApiKey As String
        ''' <summary> Api Key of client </summary>
        Property ApiKey() As String Implements IBaseService.ApiKey
            Get
                ' The key is read back from Authentication, so it reflects the last accepted
                ' value.
                Return If(Authentication Is Nothing, Nothing, Authentication.ApiKey)
            End Get
            Set(ByVal value As String)
                Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(value), "ApiKey must be not null!")

                ' Setting the same key keeps the current Authentication instance; a different key
                ' replaces it, and later calls and cache lookups use the new object.
                If value = ApiKey Then Exit Property

                Authentication = New Authentication() With {.ApiKey = value}
            End Set
        End Property
#End Region

#Region " Proxy Manage "
        ''' <summary>
        ''' Assigned once by each constructor and used by both the synchronous and the asynchronous
        ''' methods.
        ''' </summary>
        Protected Property SearchProxy() As ISearch

        Protected Function CreateProxy(Of T)() As T
            ' XmlRpcProxyGen builds a runtime implementation of interface T, and that
            ' implementation also implements IXmlRpcProxy, which is why the cast on the next line
            ' works.
            Dim client As T = XmlRpcProxyGen.Create(Of T)()
            ' The URL is read from settings only when the proxy is created, so a later settings
            ' change does not affect an existing proxy.
            DirectCast(client, IXmlRpcProxy).Url = My.Settings.XmlRpcUrl
            Return client
        End Function

        Protected Sub ManageException(ByVal ex As Exception)
            ' Always throws. Faults are mapped to TelrolinException and anything else is rethrown,
            ' so a caller's Return after this is reached only on success.
            If TypeOf ex Is XmlRpcFaultException Then
                Throw CreateException(CType(ex, XmlRpcFaultException))
            Else
                Throw ex
            End If
        End Sub

        Protected Function CreateException(ByVal rpcException As XmlRpcFaultException) As TelrolinException
            Contract.Requires(Of ArgumentNullException)(rpcException IsNot Nothing, "rpcException must be not null!")

            ' Uses the XmlRpcFaultException-to-TelrolinException map set up by
            ' BaseServiceMapping.DefineMapping in the shared constructor.
            Return Mapper.Map(Of XmlRpcFaultException, TelrolinException)(rpcException)
        End Function
#End Region

#Region "Test"
        Public Overridable Function Test() As Boolean Implements IBaseService.Test
            ' The result stays False unless the reply holds a "test" entry equal to SUCCESS.
            Dim isValid As Boolean = False

            Try
                Dim xmlResult As XmlRpcStruct = SearchProxy.Test(Authentication)

                If xmlResult.ContainsKey("test") Then
                    ' The comparison ignores case: "success" gives True, while "FAIL" gives False,
                    ' as does a reply with no "test" key.
                    isValid = (String.Compare(xmlResult("test").ToString(), "SUCCESS", True) = 0)
                End If

            Catch ex As Exception
                ManageException(ex)
            End Try

            Return isValid
        End Function

        Public Overridable Sub TestAsync(ByVal userState As Object) Implements IBaseService.TestAsync
            Try
                ' This only catches errors raised while starting the call. A fault is reported
                ' through TestCompleted with UserState set; any other exception goes back to the
                ' caller. The reply itself arrives in TestCallBack.
                SearchProxy.BeginTest(Authentication, AddressOf TestCallBack, userState)

            Catch excp As Exception
                If TypeOf excp Is XmlRpcFaultException Then
                    Dim ex As XmlRpcFaultException = DirectCast(excp, XmlRpcFaultException)
                    OnTestCompleted(New TestCompletedEventArgs() With {
                                .Error = New [Error] With {
                                    .Code = ex.FaultCode.ToString(),
                                    .Message = ex.Message},
                                .Result = False,
                                .UserState = userState})
                Else
                    Throw
                End If
            End Try
        End Sub

        Protected Sub TestCallBack(ByVal asr As IAsyncResult)
            ' asr is the result object created by BeginTest. Its ClientProtocol is the proxy that
            ' started the call, so EndTest runs on that same instance, and AsyncState carries back
            ' the caller's userState.
            Dim res As XmlRpcAsyncResult = CType(asr, XmlRpcAsyncResult)
            Dim rpc As ISearch = DirectCast(res.ClientProtocol, ISearch)
            Try
                ' EndTest rethrows any error from the remote call; the handler below turns it into
                ' an event instead of letting it escape the callback.
                Dim xmlResult As XmlRpcStruct = rpc.EndTest(asr)
                Dim isValid As Boolean = False

                If xmlResult.ContainsKey("test") Then
                    isValid = (String.Compare(xmlResult("test").ToString(), "SUCCESS", True) = 0)
                End If

                OnTestCompleted(New TestCompletedEventArgs() With {
                            .Error = Nothing,
                            .Result = isValid,
                            .UserState = res.AsyncState})

            Catch excp As Exception
                If TypeOf excp Is XmlRpcFaultException Then
                    Dim ex As XmlRpcFaultException = DirectCast(excp, XmlRpcFaultException)
                    OnTestCompleted(New TestCompletedEventArgs() With {
                            .Error = New [Error] With {
                                .Code = ex.FaultCode.ToString(),
                                .Message = ex.Message},
                            .Result = False,
                            .UserState = res.AsyncState})
                Else
                    ' Non-fault errors get an empty Code, which sets them apart from server
                    ' faults, whose Code holds the fault code as text.
                    OnTestCompleted(New TestCompletedEventArgs() With {
                            .Error = New [Error] With {.Code = "", .Message = excp.Message},
                            .Result = False,
                            .UserState = res.AsyncState})
                End If
            End Try
        End Sub

        ''' <summary> Raised when a TestAsync operation completes.</summary>
        Public Event TestCompleted As IBaseService.TestCompletedEventHandler Implements IBaseService.TestCompleted
        Protected Sub OnTestCompleted(ByVal e As TestCompletedEventArgs)
            ' RaiseEvent does nothing when no handler is attached.
            RaiseEvent TestCompleted(Me, e)
        End Sub
#End Region

#Region "GetData"
        Public Overridable Function GetData() As TelrolinData Implements IBaseService.GetData
            Dim data As TelrolinData = Nothing

            Try
                ' The operation name "GetData" and Authentication are the same ones used by
                ' GetDataAsync and GetDataCallBack, so the synchronous and asynchronous paths
                ' share cache entries.
                data = ExecuteQuery(Of TelrolinData)("GetData", Function() SearchProxy.GetData(Authentication), DirectCast(Authentication, Object))
            Catch ex As Exception
                ManageException(ex)
            End Try

            Return data
        End Function

        Public Overridable Sub GetDataAsync(ByVal userState As Object) Implements IBaseService.GetDataAsync
            Try
                ' On a cache hit, GetDataCompleted is raised on the calling thread before this
                ' method returns, with no remote call made.
                Dim result = GetResultFromCache(Of TelrolinData)("GetData", DirectCast(Authentication, Object))

                If result Is Nothing Then
                    SearchProxy.BeginGetData(Authentication, AddressOf GetDataCallBack, userState)
                Else
                    OnGetDataCompleted(New GetDataCompletedEventArgs() With {
                               .Error = Nothing,
                               .Result = True,
                               .TelrolinData = result,
                               .UserState = userState})
                End If

            Catch excp As Exception
                If TypeOf excp Is XmlRpcFaultException Then
                    Dim ex As XmlRpcFaultException = DirectCast(excp, XmlRpcFaultException)
                    ' Unlike TestAsync, the Error here is built with the AutoMapper fault-to-Error
                    ' map, not field by field.
                    OnGetDataCompleted(New GetDataCompletedEventArgs() With {
                                .Error = Mapper.Map(Of XmlRpcFaultException, [Error])(ex),
                                .Result = False,
                                .TelrolinData = Nothing,
                                .UserState = userState})
                Else
                    Throw
                End If
            End Try
        End Sub

        Private Sub GetDataCallBack(ByVal asr As IAsyncResult)
            Dim res As XmlRpcAsyncResult = CType(asr, XmlRpcAsyncResult)
            Dim rpc As ISearch = DirectCast(res.ClientProtocol, ISearch)
            Try
                Dim xmlTelrolinData As XmlRpcStruct = rpc.EndGetData(asr)
                Dim data = Mapper.Map(Of XmlRpcStruct, TelrolinData)(xmlTelrolinData)

                ' Caching happens before the event is raised, so a handler that calls GetData or
                ' GetDataAsync again gets the cached value.
                SetResultInCache("GetData", data, DirectCast(Authentication, Object))
                OnGetDataCompleted(New GetDataCompletedEventArgs() With {
                            .Error = Nothing,
                            .Result = True,
                            .TelrolinData = data,
                            .UserState = res.AsyncState})

            Catch excp As Exception
                If TypeOf excp Is XmlRpcFaultException Then
                    Dim ex As XmlRpcFaultException = DirectCast(excp, XmlRpcFaultException)
                    ' TelrolinData stays at its default on a fault.
                    OnGetDataCompleted(New GetDataCompletedEventArgs() With {
                            .Error = Mapper.Map(Of XmlRpcFaultException, [Error])(ex),
                            .Result = False,
                            .UserState = res.AsyncState})
                Else
                    OnGetDataCompleted(New GetDataCompletedEventArgs() With {
                            .Error = New [Error] With {.Code = "", .Message = excp.Message},
                            .Result = False,
                            .UserState = res.AsyncState})
                End If
            End Try
        End Sub

        ''' <summary> Raised when a GetDataAsync operation completes.</summary>
        Public Event GetDataCompleted As IBaseService.GetDataCompletedEventHandler Implements IBaseService.GetDataCompleted
        Protected Sub OnGetDataCompleted(ByVal e As GetDataCompletedEventArgs)
            RaiseEvent GetDataCompleted(Me, e)
        End Sub
#End Region
#End Region

#Region " Private Methods - Support "
        Protected Function GetResultFromCache(Of T)(ByVal operationName As String, ByVal ParamArray args As Object()) As T
            ' Nothing for reference types. No adapter, a cache miss, or any exception while
            ' building the key or reading all give this default, and callers treat it as a miss.
            Dim resultValue As T = Nothing

            If CacheAdapter IsNot Nothing Then
                Try
                    Dim container = RequestContainer.Create(operationName, args)
                    ' The key is built from both the operation name and the arguments;
                    ' SetResultInCache builds it the same way, which is how a read finds what a
                    ' write stored.
                    Dim requestKey As String = HashGenerator.GenerateKey(container)
                    resultValue = CacheAdapter.GetData(Of T)(requestKey)
                Catch ex As Exception
                    resultValue = Nothing
                End Try
            End If

            Return resultValue
        End Function

        Protected Sub SetResultInCache(Of T)(ByVal operationName As String, ByVal resultValue As T, ByVal ParamArray args As Object())
            If CacheAdapter IsNot Nothing Then
                Try
                    Dim container = RequestContainer.Create(operationName, args)
                    Dim requestKey As String = HashGenerator.GenerateKey(container)
                    ' Any exception from key building or storing is swallowed, so a cache failure
                    ' never fails the call, and the result is still returned uncached.
                    CacheAdapter.SetData(Of T)(requestKey, resultValue)
                Catch ex As Exception

                End Try
            End If
        End Sub
#End Region

#Region " Private Method "
        Protected Function ExecuteQuery(Of Tout)(operationName As String, noCacheFunc As Func(Of XmlRpcStruct), ParamArray args As Object()) As Tout
            ' Cache first: the delegate is called only when nothing usable was found.
            Dim result As Tout = GetResultFromCache(Of Tout)(operationName, args)

            If result Is Nothing Then
                ' The delegate makes the remote call; its exceptions are not caught here, so they
                ' reach the caller, where GetData passes them to ManageException.
                Dim resultInStructure As XmlRpcStruct = noCacheFunc.Invoke()
                result = Mapper.Map(Of XmlRpcStruct, Tout)(resultInStructure)
                ' The mapped object is cached, not the raw struct, so a later hit needs no
                ' mapping.
                SetResultInCache(Of Tout)(operationName, result, args)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Overload for operations that return an array of structs; the delegate's return type
        ''' decides which overload is called.
        ''' </summary>
        Protected Function ExecuteQuery(Of Tout)(operationName As String, noCacheFunc As Func(Of XmlRpcStruct()), ParamArray args As Object()) As Tout
            Dim result As Tout = GetResultFromCache(Of Tout)(operationName, args)

            If result Is Nothing Then
                Dim resultInStructure As XmlRpcStruct() = noCacheFunc.Invoke()
                result = Mapper.Map(Of XmlRpcStruct(), Tout)(resultInStructure)
                SetResultInCache(Of Tout)(operationName, result, args)
            End If

            Return result
        End Function
#End Region
    End Class
End Namespace
