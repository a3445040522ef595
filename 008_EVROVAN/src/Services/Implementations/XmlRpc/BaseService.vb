Imports AutoMapper
Imports EVROVAN.Entities
Imports EVROVAN.Services.Implementations
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.XmlRpc.Interfaces
Imports System.Diagnostics.Contracts

Namespace Services.Implementations.XmlRpc
    ''' <summary>
    ''' Base for service classes: optional result cache, async test and data calls reported through
    ''' events, and fault-to-exception mapping. Nothing in this class assigns SearchProxy or
    ''' Authentication, so both must be set before Test, TestAsync, GetData or GetDataAsync run.
    ''' </summary>
    Public MustInherit Class BaseService
        Implements Interfaces.IBaseService

#Region " Fields "

        ''' <summary>
        ''' Nothing means no caching, so every ExecuteQuery call then goes to the remote service.
        ''' </summary>
        Private _CacheAdapter As ICacheAdapter
        Protected Authentication As EVROVAN.XmlRpc.Authentication
        Private _ApiKey As String

#End Region

#Region " Constructors "

        Shared Sub New()

        End Sub

        ''' <summary>
        '''     Initializes a new instance of BaseService
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        '''     Initializes a new instance of BaseService
        ''' </summary>
        Public Sub New(cacheAdapter As ICacheAdapter)
            ' Assigned without the null check that the CacheAdapter setter applies, so Nothing is
            ' accepted here and simply disables caching.
            Me._CacheAdapter = cacheAdapter
        End Sub

        Public Sub New(apiKey As String, cacheAdapter As ICacheAdapter)
            Me.New(cacheAdapter)
            Me._ApiKey = apiKey
        End Sub

        ''' <summary>
        ''' Leaves the cache adapter unset, so instances built this way never cache.
        ''' </summary>
        Public Sub New(apiKey As String)
            _ApiKey = apiKey
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        '''     Gets or sets the cache implementation
        ''' </summary>
        Public Property CacheAdapter As ICacheAdapter Implements Interfaces.IBaseService.CacheAdapter
            Get
                Return Me._CacheAdapter
            End Get
            Set(value As ICacheAdapter)
                Contract.Requires(Of ArgumentNullException)(value IsNot Nothing, "CacheAdapter must be not null!")
                Me._CacheAdapter = value
            End Set
        End Property

        ''' <summary>
        '''     Gets or sets the current apiKey
        ''' </summary>
        Public Property ApiKey As String
            Get
                Return _ApiKey
            End Get
            Set(value As String)
                ' Rejects the empty string as well as Nothing, although the message mentions only
                ' null.
                Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(value), "ApiKey must be not null!")
                _ApiKey = value
            End Set
        End Property

        ''' <summary>
        '''     Gets or sets the ISearch service.
        ''' </summary>
        ''' <value>
        '''     The search proxy.
        ''' </value>
        Protected Property SearchProxy As EVROVAN.XmlRpc.Interfaces.ISearch

#End Region

#Region " Methods "

        ''' <summary>
        '''     Create This current proxy
        ''' </summary>
        ''' <typeparam name="T">The type of the proxy to create</typeparam>
        Protected Function CreateProxy(Of T)() As T
            ' The key is read when this runs, so changing ApiKey afterwards does not alter proxies
            ' already created.
            Return XmlRpc.ProxyGenerator.CreateProxy(Of T)(_ApiKey)
        End Function

        ''' <summary>
        '''     Manages the exception.
        ''' </summary>
        ''' <param name="ex"> The ex. </param>
        Protected Sub ManageException(ex As Exception)
            Throw ex
        End Sub

        ''' <summary>
        '''     Creates the exception.
        ''' </summary>
        ''' <param name="rpcException"> The RPC exception. </param>
        ''' <returns> </returns>
        Protected Function CreateException(rpcException As CookComputing.XmlRpc.XmlRpcFaultException) _
            As Exceptions.TelrolinException
            ' Relies on the XmlRpcFaultException map from BaseServiceMapping.DefineMapping being
            ' registered first.
            Contract.Requires(Of ArgumentNullException)(rpcException IsNot Nothing, "rpcException must be not null!")
            Return Mapper.Map(Of Exceptions.TelrolinException)(rpcException)
        End Function

        ''' <summary>
        '''     Tests the authentication
        ''' </summary>
        Public Overridable Function Test() As Boolean Implements Interfaces.IBaseService.Test
            ' Success is signalled only by not throwing; a fault from the remote call reaches the
            ' caller.
            SearchProxy.GetData(Me.Authentication)
            Return True
        End Function

        ''' <summary>
        '''     Tests the authentication asynchronously
        ''' </summary>
        ''' <param name="userState"> State of the user. </param>
        Public Overridable Sub TestAsync(userState As Object) Implements Interfaces.IBaseService.TestAsync
            SearchProxy.BeginGetData(New AsyncCallback(AddressOf Me.TestCallBack), userState, Me.Authentication)
        End Sub

        ''' <summary>
        '''     Tests the call back.
        ''' </summary>
        ''' <param name="asr"> The asr. </param>
        Protected Sub TestCallBack(asr As IAsyncResult)
            Try
                Dim struct As CookComputing.XmlRpc.XmlRpcStruct = Me.SearchProxy.EndGetData(asr)
                ' The test counts as passed when the remote call returns a non-null struct.
                Me.OnTestCompleted(New EventArgs.TestCompletedEventArgs(asr.AsyncState, struct IsNot Nothing))
            Catch ex As Exception
                ' Subscribers are told of the failure; the exception travels in the event args.
                Me.OnTestCompleted(New EventArgs.TestCompletedEventArgs(asr.AsyncState, False, ex))
            End Try
        End Sub

        ''' <summary>
        '''     Occurs when [test completed].
        ''' </summary>
        Public Event TestCompleted(sender As Object, e As EventArgs.TestCompletedEventArgs) _
            Implements Interfaces.IBaseService.TestCompleted

        ''' <summary>
        '''     Called when [test completed].
        ''' </summary>
        ''' <param name="e"> The <see cref="EventArgs.TestCompletedEventArgs" /> instance containing the event data. </param>
        Protected Sub OnTestCompleted(e As EventArgs.TestCompletedEventArgs)
            RaiseEvent TestCompleted(Me, e)
        End Sub

        ''' <summary>
        '''     Gets authentication data
        ''' </summary>
        ''' <returns> </returns>
        Public Overridable Function GetData() As TelrolinData Implements Interfaces.IBaseService.GetData
            ' No args are passed, so the cache key is built from "GetData" alone and every call on
            ' this instance shares one entry.
            Dim dataResult As TelrolinData =
                    Me.ExecuteQuery(Of TelrolinData)(
                        "GetData", Function() Me.SearchProxy.GetData(Me.Authentication))
            ' Assigned on every call, cache hits included, so the result carries this instance's
            ' current key.
            dataResult.ApiKey = _ApiKey
            Return dataResult
        End Function

        Public Overridable Sub GetDataAsync(userState As Object) Implements Interfaces.IBaseService.GetDataAsync
            SearchProxy.BeginGetData(New AsyncCallback(AddressOf Me.GetDataCallBack), userState, Me.Authentication)
        End Sub

        Private Sub GetDataCallBack(asr As IAsyncResult)
            Try
                Dim struct As CookComputing.XmlRpc.XmlRpcStruct = Me.SearchProxy.EndGetData(asr)
                ' Unlike GetData, this path neither reads nor writes the cache and does not set
                ' ApiKey on the result.
                Dim results = Mapper.Map(Of TelrolinData)(struct)
                Me.OnGetDataCompleted(New EventArgs.GetDataCompletedEventArgs(asr.AsyncState, results))
            Catch ex As Exception
                ' Results are Nothing on failure; the exception travels in the event args.
                Me.OnGetDataCompleted(New EventArgs.GetDataCompletedEventArgs(asr.AsyncState, Nothing, ex))
            End Try
        End Sub

        Public Event GetDataCompleted(sender As Object, e As EventArgs.GetDataCompletedEventArgs) _
            Implements Interfaces.IBaseService.GetDataCompleted

        Protected Sub OnGetDataCompleted(e As EventArgs.GetDataCompletedEventArgs)
            RaiseEvent GetDataCompleted(Me, e)
        End Sub


        ''' <summary>
        ''' Returns Nothing, the default of T, when no adapter is set, and ExecuteQuery treats that
        ''' as a cache miss.
        ''' </summary>
        Protected Function GetResultFromCache(Of T)(operationName As String, ParamArray args() As Object) As T
            If Me._CacheAdapter IsNot Nothing Then
                Dim key As String = CacheAdapter.ComputeHashKey(operationName, args)
                Return CacheAdapter.GetCacheResult(Of T)(key)
            End If
            Return Nothing
        End Function

        Protected Sub SetResultInCache(Of T)(operationName As String, resultValue As T, ParamArray args() As Object)
            If Me._CacheAdapter IsNot Nothing Then
                Dim key As String = CacheAdapter.ComputeHashKey(operationName, args)
                CacheAdapter.SetCacheResult(key, resultValue)
            End If
        End Sub

        ''' <summary>
        ''' The steps run in this order: cache lookup, remote call, map, then store. A mapped result
        ''' of Nothing is stored but reads back as a miss, so such operations hit the service every
        ''' time.
        ''' </summary>
        Protected Function ExecuteQuery(Of Tout)(operationName As String,
                                   noCacheFunc As Func(Of CookComputing.XmlRpc.XmlRpcStruct), ParamArray args() As Object) _
            As Tout
            'Try get from the cache
            Dim cacheResult = Me.GetResultFromCache(Of Tout)(operationName, args)
            If cacheResult IsNot Nothing Then
                Return cacheResult
            End If
            Dim result As CookComputing.XmlRpc.XmlRpcStruct = noCacheFunc.Invoke()
            Dim internalResult As Tout = Mapper.Map(Of CookComputing.XmlRpc.XmlRpcStruct, Tout)(result)
            Me.SetResultInCache(Of Tout)(operationName, internalResult, args)
            Return internalResult
        End Function

        ''' <summary>
        ''' Same flow as the single-struct overload, for operations that return an array of structs.
        ''' </summary>
        Protected Function ExecuteQuery(Of Tout)(operationName As String,
                                   noCacheFunc As Func(Of CookComputing.XmlRpc.XmlRpcStruct()),
                                   ParamArray args() As Object) As Tout
            'Try get from the cache
            Dim cacheResult = Me.GetResultFromCache(Of Tout)(operationName, args)
            If cacheResult IsNot Nothing Then
                Return cacheResult
            End If
            Dim result As CookComputing.XmlRpc.XmlRpcStruct() = noCacheFunc.Invoke()
            Dim internalResult As Tout = Mapper.Map(Of CookComputing.XmlRpc.XmlRpcStruct(), Tout)(result)
            Me.SetResultInCache(Of Tout)(operationName, internalResult, args)
            Return internalResult
        End Function

#End Region

    End Class
End Namespace
