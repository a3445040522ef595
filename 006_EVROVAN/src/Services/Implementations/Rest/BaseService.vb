Imports System.IO
Imports System.Diagnostics.Contracts
Imports AutoMapper
Imports EVROVAN.Entities
Imports EVROVAN.Json
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.Services.Interfaces.Rest
Imports EVROVAN.Utilities

Namespace Services.Implementations.Rest
''' <summary>
''' Base for the REST services: keeps the API key, optional cache, requester and JSON parser. Async
''' calls report through events; web errors become Error values.
''' </summary>
Public MustInherit Class BaseService
  Implements IBaseService

  ''' <summary>
  ''' Runs once before the type is first used, so the AutoMapper maps exist before any Mapper.Map
  ''' call below.
  ''' </summary>
  Shared Sub New()
    BaseServiceMapping.DefineMapping()
  End Sub


  ''' <summary>
  '''   Initialize a new instance of the BaseService with a given API Key and a ICacheAdapter.
  ''' </summary>
  ''' <param name="apiKey">The Telrolin API Key used for all REST requests.</param>
  ''' <param name="cacheAdapter">The ICacheAdapter used to cache the requests results.</param>
  Public Sub New(ByVal apiKey As String, ByVal cacheAdapter As ICacheAdapter)
    ' The ApiKey setter runs before _Requester exists, so its requester update is skipped here and
    ' the key reaches the requester through its constructor.
    Me.ApiKey = apiKey
    ' The setter requires a non-null adapter; to run without a cache use the one-argument
    ' constructor.
    Me.CacheAdapter = cacheAdapter


    Me._Requester = New RestRequester(apiKey)
  End Sub

  ''' <summary>
  '''   Initialize a new instance of the BaseService with a given API Key.
  ''' </summary>
  ''' <param name="apiKey">The Telrolin API Key used for all REST requests.</param>
  Public Sub New(ByVal apiKey As String)
    ' CacheAdapter stays Nothing here, so cache reads miss and writes are skipped.
    Me.ApiKey = apiKey


    Me._Requester = New RestRequester(apiKey)
  End Sub


#Region "Properties"

  ''' <summary>The ICacheAdapter used to cache the requests results.</summary>
  ''' <exception cref="ArgumentNullException">value</exception>
  Public Property CacheAdapter As ICacheAdapter
    Get
      Return _CacheAdapter
    End Get

    Set(ByVal value As ICacheAdapter)
      Contract.Requires(Of ArgumentNullException)(value IsNot Nothing, "CacheAdapter must be not null!")

      _CacheAdapter = value
    End Set
  End Property
  Private _CacheAdapter As ICacheAdapter

  ''' <summary>The Telrolin API Key used for all REST requests.</summary>
  ''' <exception cref="ArgumentNullException">value</exception>
  Public Property ApiKey As String
    Get
      Return _ApiKey
    End Get

    Set(ByVal value As String)
      ' An empty key is rejected as well as Nothing.
      Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(value), "ApiKey must be not null!")

      _ApiKey = value

      ' Needed because the constructors set ApiKey before creating _Requester; later changes are
      ' pushed to the requester.
      If _Requester IsNot Nothing Then
        _Requester.ApiKey = value
      End If
    End Set
  End Property
  ''' <summary>
  ''' Writing this field directly skips both the check and the requester update.
  ''' </summary>
  Protected _ApiKey As String

#End Region


  ''' <summary>
  ''' Field initializers run before the constructor body, so this Nothing does not overwrite the
  ''' requester created there.
  ''' </summary>
  Protected _Requester As RestRequester = Nothing
  Protected _JsonParser As IJsonParser = New JsonParser()

#Region "IBaseService"

  ''' <summary>
  ''' [ASync]
  ''' Execute a test request to the REST Test Query.
  ''' The result is stored in the TestCompletedEventArgs.
  ''' Result takes True if the test is a success, False otherwise.
  ''' </summary>
  ''' <param name="userState">The state object passed to the Async method invocation.</param>
  ''' <remarks>The TestCompleted event is raised when the Async call is completed.</remarks>
  Public Overridable Sub TestAsync(ByVal userState As Object) Implements IBaseService.TestAsync
    Try
      Dim requestUrl As String = RequestUrlHelper.TestRequestUrl()
      Me._Requester.GetResponseAsync(requestUrl, AddressOf TestAsyncCallback, userState, "GET", Nothing)
    Catch ex As Exception
      ' Only a WebException thrown while starting the request becomes a TestCompleted event with
      ' Result False; Error is Nothing if the response body cannot be read.
      If TypeOf ex Is Net.WebException Then
        Me.OnTestCompleted(New TestCompletedEventArgs() With {.Error = Me.CreateErrorFromWebException(DirectCast(ex, Net.WebException)),
                                                              .Result = False,
                                                              .UserState = userState})
      Else
        Throw
      End If
    End Try
  End Sub

  Private Sub TestAsyncCallback(ByVal responseString As String, ByVal ex As Exception, ByVal stateObject As Object)
    If ex Is Nothing Then
      Dim resultObject As JsonObject = Me._JsonParser.ParseIntoSingleObject(responseString)

      If resultObject IsNot Nothing AndAlso resultObject.ContainsKey("test") Then
        Dim eventArgs As New TestCompletedEventArgs() With {.Error = Nothing,
                                                            .UserState = stateObject}

        ' Case-insensitive: "SUCCESS" or "success" gives True, any other value gives False with no
        ' Error.
        eventArgs.Result = String.Compare(resultObject("test").ToString(), "SUCCESS", StringComparison.OrdinalIgnoreCase) = 0
        Me.OnTestCompleted(eventArgs)

      Else
        ' A reply that does not parse or has no "test" key counts as failure but carries no Error.
        Dim eventArgs As New TestCompletedEventArgs() With {.Error = Nothing,
                                                            .UserState = stateObject}

        eventArgs.Result = False
        Me.OnTestCompleted(eventArgs)

      End If

    ElseIf TypeOf ex Is Net.WebException Then
      Me.OnTestCompleted(New TestCompletedEventArgs() With {.Error = Me.CreateErrorFromWebException(DirectCast(ex, Net.WebException)),
                                                            .Result = False,
                                                            .UserState = stateObject})
    Else
      ' Other exceptions leave the callback and no TestCompleted event is raised.
      Throw ex
    End If
  End Sub

  ''' <summary>
  ''' The TestCompleted event is raised when the TestAsync method is finished.
  ''' Result takes True if the test is a success, False otherwise.
  ''' </summary>
  Public Event TestCompleted(sender As Object, e As TestCompletedEventArgs) Implements IBaseService.TestCompleted

  Protected Sub OnTestCompleted(e As TestCompletedEventArgs)
    RaiseEvent TestCompleted(Me, e)
  End Sub


  ''' <summary>
  ''' [ASync]
  ''' Execute a test request to the REST GetData Query.
  ''' The result is stored in the GetDataCompletedEventArgs.
  ''' Result takes the latest GetData, and Nothing in case of error.
  ''' </summary>
  ''' <param name="userState">The state object passed to the Async method invocation.</param>
  Public Overridable Sub GetDataAsync(userState As Object) Implements IBaseService.GetDataAsync
    Try
      ' The key combines the API key, "GetData", this URL and no session id; the write after a
      ' reply uses the same parts, so they must stay identical for hits.
      Dim cachedResult As TelrolinData = Me.GetResultFromCache(Of TelrolinData)("GetData", RequestUrlHelper.GetDataRequestUrl(), Nothing)

      If cachedResult Is Nothing Then
        Me._Requester.GetResponseAsync(RequestUrlHelper.GetDataRequestUrl(),
                                       AddressOf GetDataAsyncCallback,
                                       userState,
                                       "GET",
                                       Nothing)
      Else
        ' A cache hit raises GetDataCompleted synchronously, before GetDataAsync returns, so
        ' handlers must be attached before the call.
        Me.OnGetDataCompleted(New GetDataCompletedEventArgs() With {.Error = Nothing,
                                                                    .Result = True,
                                                                    .TelrolinData = cachedResult,
                                                                    .UserState = userState})
      End If
    Catch ex As Exception
      If TypeOf ex Is Net.WebException Then
        Me.OnGetDataCompleted(New GetDataCompletedEventArgs() With {.Error = Me.CreateErrorFromWebException(DirectCast(ex, Net.WebException)),
                                                                    .Result = False,
                                                                    .TelrolinData = Nothing,
                                                                    .UserState = userState})
      Else
        Throw
      End If
    End Try
  End Sub

  Private Sub GetDataAsyncCallback(ByVal responseString As String, ByVal ex As Exception, ByVal stateObject As Object)
    If ex Is Nothing Then
      Dim resultObject As JsonObject = Me._JsonParser.ParseIntoSingleObject(responseString)

      ' When the parser returns Nothing, the failure is reported with an empty Code and the
      ' default message.
      If resultObject IsNot Nothing Then
        Dim result As TelrolinData = Mapper.Map(Of JsonObject, TelrolinData)(resultObject)
        Me.SetResultInCache(Of TelrolinData)("GetData", RequestUrlHelper.GetDataRequestUrl(), result)
        Me.OnGetDataCompleted(New GetDataCompletedEventArgs() With {.Error = Nothing,
                                                                    .UserState = stateObject,
                                                                    .Result = True,
                                                                    .TelrolinData = result})
      Else
        Me.OnGetDataCompleted(New GetDataCompletedEventArgs() With {.Error = New [Error]() With {.Code = "",
                                                                                                 .Message = TelrolinErrorMessages.GetDefaultMessage()},
                                                                    .UserState = stateObject,
                                                                    .Result = False,
                                                                    .TelrolinData = Nothing})
      End If

    ElseIf TypeOf ex Is Net.WebException Then
      Me.OnGetDataCompleted(New GetDataCompletedEventArgs() With {.Error = Me.CreateErrorFromWebException(DirectCast(ex, Net.WebException)),
                                                                  .Result = False,
                                                                  .UserState = stateObject,
                                                                  .TelrolinData = Nothing})
    Else
      Throw ex
    End If
  End Sub

  ''' <summary>
  ''' The GetDataCompleted event is raised when the GetDataAsync method is finished.
  ''' Result takes the latest GetData.
  ''' </summary>
  Public Event GetDataCompleted(sender As Object, e As GetDataCompletedEventArgs) Implements IBaseService.GetDataCompleted

  Protected Sub OnGetDataCompleted(e As GetDataCompletedEventArgs)
    RaiseEvent GetDataCompleted(Me, e)
  End Sub

#End Region

#Region "Protected Methods"

  ''' <summary>
  ''' Never returns normally: a WebException is replaced by the mapped TelrolinException when its
  ''' response gives one, anything else is rethrown.
  ''' </summary>
  Protected Sub ManageException(ex As Exception)
    If TypeOf ex Is System.Net.WebException Then
      Throw If(Me.CreateException(DirectCast(ex, System.Net.WebException)), ex)
    Else
      Throw ex
    End If
  End Sub

  ''' <summary>
  ''' Returns Nothing when the response is missing, unreadable or not a JSON object; every failure
  ''' here is swallowed, including a WebException with no Response.
  ''' </summary>
  Protected Function CreateException(webException As Net.WebException) As Exceptions.TelrolinException
    Contract.Requires(Of ArgumentNullException)(webException IsNot Nothing, "webException must be not null!")

    Dim resultException As Exceptions.TelrolinException = Nothing

    Try
      Dim content As String

      Using Stream As Stream = webException.Response.GetResponseStream()
        Using SR As New System.IO.StreamReader(Stream)
          content = SR.ReadToEnd()
        End Using
      End Using

      Dim exceptionJsonObject As JsonObject = Me._JsonParser.ParseIntoSingleObject(content)

      If exceptionJsonObject IsNot Nothing Then
        resultException = Mapper.Map(Of JsonObject, Exceptions.TelrolinException)(exceptionJsonObject)
      End If
    Catch ex As Exception
      'We can't get the content or deserialize it, so no exception is created
    End Try

    Return resultException
  End Function

  ''' <summary>
  ''' Like CreateException, but a response that is missing or unreadable, such as after a timeout,
  ''' gives an Error with an empty Code and the web error's message.
  ''' </summary>
  Protected Function CreateErrorFromWebException(webException As Net.WebException) As [Error]
    Contract.Requires(Of ArgumentNullException)(webException IsNot Nothing, "webException must be not null!")

    Dim errorResult As [Error] = Nothing

    Try
      Dim content As String

      Using Stream As Stream = webException.Response.GetResponseStream()
        Using SR As New StreamReader(Stream)
          content = SR.ReadToEnd()
        End Using
      End Using

      Dim errorJsonObject As JsonObject = Me._JsonParser.ParseIntoSingleObject(content)

      If errorJsonObject IsNot Nothing Then
        errorResult = Mapper.Map(Of JsonObject, [Error])(errorJsonObject)
      End If
    Catch ex As Exception
      'We can't get the content or deserialize it, so the web error's own message is given
      errorResult = New [Error]() With {.Code = "", .Message = webException.Message}
    End Try

    Return errorResult
  End Function

#Region "Cache"

  ''' <summary>
  ''' Implementation of the get pattern using a CacheAdapter object if provided.
  ''' If the CacheAdapter or is null, so return the default value of type T.
  ''' Otherwise try to get the from the CacheAdapter and return it.
  ''' </summary>
  ''' <typeparam name="T">The type of the cached data</typeparam>
  ''' <param name="operationName">The name of the operation to be performed, for the hash key generation.</param>
  ''' <param name="requestUrl">The requestUrl for the web request, for the hash key generation.</param>
  ''' <param name="sessionId">[Optional] sessionId used to generation web request, for the hash key generation.</param>
  ''' <returns>Return the cached data if cached or the default value (Nothing normally) of type T.</returns>
  Protected Function GetResultFromCache(Of T)(ByVal operationName As String,
                                              ByVal requestUrl As String,
                                              Optional ByVal sessionId As String = Nothing) As T
    Dim result As T = Nothing

    ' No adapter gives the default of T, Nothing for reference types; any failure while building
    ' the key or reading also counts as a miss.
    If Me.CacheAdapter IsNot Nothing Then
      Try
        ' The key includes the API key, so after ApiKey changes earlier entries are no longer
        ' found.
        Dim key As String = HashGenerator.GenerateKey(Me.ApiKey, operationName, requestUrl, sessionId)

        result = Me.CacheAdapter.GetData(Of T)(key)
      Catch ex As Exception
        'No exception are thrown if something went wrong during the CacheAdapter access.
        Return Nothing
      End Try
    End If

    Return result
  End Function

  ''' <summary>
  ''' Set a result in the Cache with the specific given key.
  ''' </summary>
  ''' <typeparam name="T">The type of the cached data</typeparam>
  ''' <param name="operationName">The name of the operation to be performed, for the hash key generation.</param>
  ''' <param name="requestUrl">The requestUrl for the web request, for the hash key generation.</param>
  ''' <param name="resultValue">The data to be cached.</param>
  Protected Sub SetResultInCache(Of T)(ByVal operationName As String, ByVal requestUrl As String, ByVal resultValue As T)
    ' Passes Nothing as the session id, the same default GetResultFromCache uses, so both produce
    ' the same key.
    Me.SetResultInCache(Of T)(operationName, requestUrl, Nothing, resultValue)
  End Sub

  ''' <summary>
  ''' Set a result in the Cache with the specific given key.
  ''' </summary>
  ''' <typeparam name="T">The type of the cached data</typeparam>
  ''' <param name="operationName">The name of the operation to be performed, for the hash key generation.</param>
  ''' <param name="requestUrl">The requestUrl for the web request, for the hash key generation.</param>
  ''' <param name="sessionId">[Optional] SessionId used to generation web request, for the hash key generation.</param>
  ''' <param name="resultValue">The data to be cached.</param>
  Protected Sub SetResultInCache(Of T)(ByVal operationName As String, ByVal requestUrl As String, ByVal sessionId As String, ByVal resultValue As T)
    ' Caching is best effort: a failing key or write is ignored and never fails the request.
    If Me.CacheAdapter IsNot Nothing Then
      Try
        Dim key As String = HashGenerator.GenerateKey(Me.ApiKey, operationName, requestUrl, sessionId)

        Me.CacheAdapter.SetData(Of T)(key, resultValue)
      Catch ex As Exception

      End Try
    End If
  End Sub

  ''' <summary>
  ''' Synchronous read-through: cached value if present, else run noCacheFunc, map with mappingFunc
  ''' or AutoMapper, cache and return. If the query or mapping throws, nothing is cached.
  ''' </summary>
  Protected Function ExecuteQuery(Of Tout)(ByVal operationName As String,
                                           ByVal noCacheFunc As Func(Of JsonObject),
                                           ByVal requestUrl As String,
                                           Optional ByVal sessionId As String = Nothing,
                                           Optional ByVal mappingFunc As Func(Of JsonObject, Tout) = Nothing) As Tout
    Dim result As Tout = Me.GetResultFromCache(Of Tout)(operationName, requestUrl, sessionId)

    ' A cached Nothing counts as a miss, so a Nothing result is fetched again on every call.
    If result Is Nothing Then
      Dim jsonResult As JsonObject = noCacheFunc.Invoke()

      If mappingFunc IsNot Nothing Then
        result = mappingFunc.Invoke(jsonResult)
      Else
        result = Mapper.Map(Of JsonObject, Tout)(jsonResult)
      End If

      Me.SetResultInCache(Of Tout)(operationName, requestUrl, sessionId, result)
    End If

    Return result
  End Function

  ''' <summary>
  ''' Same as the single-object overload, but the default mapping maps the whole sequence to Tout.
  ''' </summary>
  Protected Function ExecuteQuery(Of Tout)(ByVal operationName As String,
                                           ByVal noCacheFunc As Func(Of IEnumerable(Of JsonObject)),
                                           ByVal requestUrl As String,
                                           Optional ByVal sessionId As String = Nothing,
                                           Optional ByVal mappingFunc As Func(Of IEnumerable(Of JsonObject), Tout) = Nothing) As Tout
    Dim result As Tout = Me.GetResultFromCache(Of Tout)(operationName, requestUrl, sessionId)

    If result Is Nothing Then
      Dim jsonResults As IEnumerable(Of JsonObject) = noCacheFunc.Invoke()

      If mappingFunc IsNot Nothing Then
        result = mappingFunc.Invoke(jsonResults)
      Else
        result = Mapper.Map(Of IEnumerable(Of JsonObject), Tout)(jsonResults)
      End If

      Me.SetResultInCache(Of Tout)(operationName, requestUrl, sessionId, result)
    End If

    Return result
  End Function

#End Region

#End Region

End Class
End Namespace
