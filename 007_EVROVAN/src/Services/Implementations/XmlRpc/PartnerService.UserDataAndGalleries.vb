' Fetches a logged-in user's account data, contributor statistics and gallery list from a remote
' XML-RPC user service, through blocking calls, asynchronous Begin/callback pairs, or both. Before
' each remote call the session id is attached as a session cookie on the shared UserProxy cookie
' container, and the session id and Authentication are also passed to the proxy. Each async
' starter first looks in the cache and raises its Completed event at once on a hit. On a miss it
' begins the request, passing a Tuple of session id and user state that the callback unpacks, maps
' with AutoMapper, stores under the same cache key and reports through the same event. XML-RPC
' faults become a mapped Error, while ill-formed XML responses become code "21" with "Invalid
' Session Token", which the blocking methods throw as a TelrolinException instead.
Imports EVROVAN.Services
Imports EVROVAN.Entities
Imports EVROVAN.Exceptions
Imports EVROVAN.Services.EventArgs
Imports CookComputing.XmlRpc
Imports EVROVAN.Services.Interfaces
Imports System.Diagnostics.Contracts
Imports AutoMapper

Namespace Services.Implementations.XmlRpc

    Partial Public Class PartnerService
        Inherits BaseService
        Implements IPartnerService


#Region "GetUserData"

        ''' <summary>
        ''' Get the account data (identity, credentials, statistics on contributor side, address, subscriptions...)
        ''' </summary>
        ''' <remarks>Getting the user data requires the user to be logged. Obtain its session_id calling the partners.login_user method.</remarks>
        Public Sub GetUserDataAsync(ByVal sessionId As String, ByVal userState As Object) Implements IPartnerService.GetUserDataAsync
            ' Both Nothing and an empty string fail this check, though the message only mentions
            ' null.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Try
                ' The cache key combines the method name, Authentication and the session id, so
                ' results for different sessions are kept apart; GetUserDataCallBack writes under
                ' this same key. A Nothing result is treated as a miss.
                Dim result As UserData = GetResultFromCache(Of UserData)("GetUserData", Authentication, sessionId)

                If result Is Nothing Then
                    UserProxy.CookieContainer.Add(New System.Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
                    ' The Tuple carries sessionId and userState to the callback, which runs later
                    ' and casts AsyncState back to exactly Tuple(Of String, Object), so both sides
                    ' must keep this type.
                    UserProxy.BeginGetUserData(Authentication, sessionId, AddressOf Me.GetUserDataCallBack, New Tuple(Of String, Object)(sessionId, userState))
                Else
                    ' On a cache hit the event is raised synchronously, before this method
                    ' returns, so handlers must be attached before the call.
                    OnGetUserDataCompleted(New GetUserDataCompletedEventArgs() With {.Error = Nothing, .Result = True, .SessionId = sessionId, .UserData = result, .UserState = userState})
                End If
            Catch ex As Exception
                ' Exceptions caught here come from starting the request, not from its outcome.
                ' Faults and ill-formed XML are reported through the event, but any other
                ' exception is rethrown to the caller, unlike the callback, which reports every
                ' failure.
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim xmlRpcFault As XmlRpcFaultException = TryCast(ex, XmlRpcFaultException)
                    ' Relies on an AutoMapper map from XmlRpcFaultException to Error being
                    ' configured.
                    OnGetUserDataCompleted(New GetUserDataCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xmlRpcFault), .Result = False, .UserState = userState, .SessionId = sessionId})
                ElseIf TypeOf ex Is XmlRpcIllFormedXmlException Then
                    ' An ill-formed XML response is taken to mean the session is invalid, and is
                    ' reported with this fixed code and message.
                    OnGetUserDataCompleted(New GetUserDataCompletedEventArgs() With {.Error = New [Error] With {.Code = "21", .Message = "Invalid Session Token"}, .Result = False, .UserState = userState, .SessionId = sessionId})
                Else
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' This runs when the begun request completes. Every outcome is reported through
        ''' GetUserDataCompleted.
        ''' </summary>
        Private Sub GetUserDataCallBack(ByVal asr As IAsyncResult)
            ' These casts run before the Try, so only failures from ending the call, mapping,
            ' caching or raising the event are turned into event args.
            Dim xmlRpcAsyncResult As XmlRpcAsyncResult = CType(asr, XmlRpcAsyncResult)
            ' ClientProtocol is the proxy instance that began the call, and EndGetUserData must be
            ' called on it.
            Dim proxy As EVROVAN.XmlRpc.Interfaces.IUser = DirectCast(xmlRpcAsyncResult.ClientProtocol, EVROVAN.XmlRpc.Interfaces.IUser)
            Dim args As Tuple(Of String, Object) = DirectCast(xmlRpcAsyncResult.AsyncState, Tuple(Of String, Object))

            Try
                ' EndGetUserData rethrows any fault or transport error from the request, which
                ' sends control to the Catch below.
                Dim result As XmlRpcStruct = proxy.EndGetUserData(asr)
                Dim user As UserData = Mapper.Map(Of XmlRpcStruct, UserData)(result)
                ' Only successful results are cached, so a failed request is retried on the next
                ' GetUserDataAsync call with the same session.
                SetResultInCache("GetUserData", user, Authentication, args.Item1)
                ' Raising the event inside the Try means an exception thrown by a handler is
                ' caught below, and the event is raised a second time with Result False.
                OnGetUserDataCompleted(New GetUserDataCompletedEventArgs With {.Error = Nothing, .Result = True, .UserData = user, .SessionId = args.Item1, .UserState = args.Item2})

            Catch ex As Exception
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim xmlRpcFault As XmlRpcFaultException = TryCast(ex, XmlRpcFaultException)
                    OnGetUserDataCompleted(New GetUserDataCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xmlRpcFault), .Result = False, .SessionId = args.Item1, .UserState = args.Item2})
                ElseIf TypeOf ex Is XmlRpcIllFormedXmlException Then
                    OnGetUserDataCompleted(New GetUserDataCompletedEventArgs() With {.Error = New [Error] With {.Code = "21", .Message = "Invalid Session Token"}, .Result = False, .UserState = args.Item2, .SessionId = args.Item1})
                Else
                    ' Any other failure, such as a network error, is reported with its message.
                    OnGetUserDataCompleted(New GetUserDataCompletedEventArgs() With {.Error = New [Error] With {.Code = "", .Message = ex.Message}, .Result = False, .SessionId = args.Item1, .UserState = args.Item2})
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Handlers get UserData only when Result is True. Failures set Error instead, and both
        ''' cases echo SessionId and UserState.
        ''' </summary>
        Public Event GetUserDataCompleted As IPartnerService.GetUserDataCompletedEventHandler Implements IPartnerService.GetUserDataCompleted

        Protected Sub OnGetUserDataCompleted(ByVal e As GetUserDataCompletedEventArgs)
            RaiseEvent GetUserDataCompleted(Me, e)
        End Sub

#End Region

#Region "GetUserStats"

        ''' <summary>
        ''' Retrieve informations about the contributor's account such as: name, total of files he uploaded, total of files he uploaded by status, rank, number of times image views, bandwidth used...
        ''' </summary>
        ''' <remarks>This method requires the user to be logged. Obtain its session_id calling the partners.login_user</remarks>
        Public Function GetUserStats(ByVal sessionId As String) As UserStats Implements IPartnerService.GetUserStats
            ' Rejects Nothing or empty session ids before any cookie or proxy work.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Dim result As UserStats = Nothing
            Try
                ' The cookie is added on every call, before ExecuteQuery, even if ExecuteQuery
                ' then answers without going to the proxy.
                UserProxy.CookieContainer.Add(New System.Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
                ' ExecuteQuery receives the same key name and arguments that GetUserStatsAsync
                ' uses with the cache, and the lambda defers the proxy call until ExecuteQuery
                ' invokes it.
                result = Me.ExecuteQuery(Of UserStats)("GetUserStats", Function() UserProxy.GetUserStats(Authentication, sessionId), Authentication, sessionId)
            Catch ex As Exception
                ' In the blocking API an invalid session surfaces as a TelrolinException with Code
                ' "21" that wraps the original exception. The async API reports the same case
                ' through the event instead.
                If TypeOf ex Is XmlRpcIllFormedXmlException Then
                    ' The original exception is kept as the inner exception, so callers can still
                    ' inspect the raw XML error.
                    Dim telrolinEx As New TelrolinException("Invalid Session Token", ex) With {.Code = "21"}
                    Throw telrolinEx
                Else
                    ' If ManageException returns instead of throwing, result keeps its initial
                    ' Nothing and that is what the caller gets.
                    ManageException(ex)
                End If
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Follows the same cache-then-begin pattern as GetUserDataAsync, under the key
        ''' "GetUserStats".
        ''' </summary>
        Public Sub GetUserStatsAsync(ByVal sessionId As String, ByVal userState As Object) Implements IPartnerService.GetUserStatsAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Try
                ' A hit here returns statistics stored by GetUserStatsCallBack for the same
                ' Authentication and session.
                Dim result As UserStats = GetResultFromCache(Of UserStats)("GetUserStats", Authentication, sessionId)

                If result Is Nothing Then
                    UserProxy.CookieContainer.Add(New System.Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
                    ' The callback recovers sessionId and userState from this Tuple, so its type
                    ' must not change.
                    UserProxy.BeginGetUserStats(Authentication, sessionId, AddressOf Me.GetUserStatsCallBack, New Tuple(Of String, Object)(sessionId, userState))
                Else
                    OnGetUserStatsCompleted(New GetUserStatsCompletedEventArgs With {.Error = Nothing, .Result = True, .SessionId = sessionId, .UserStats = result, .UserState = userState})
                End If
            Catch ex As Exception
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim xmlRpcFault As XmlRpcFaultException = TryCast(ex, XmlRpcFaultException)
                    OnGetUserStatsCompleted(New GetUserStatsCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xmlRpcFault), .Result = False, .UserState = userState, .SessionId = sessionId})
                ElseIf TypeOf ex Is XmlRpcIllFormedXmlException Then
                    OnGetUserStatsCompleted(New GetUserStatsCompletedEventArgs() With {.Error = New [Error] With {.Code = "21", .Message = "Invalid Session Token"}, .Result = False, .UserState = userState, .SessionId = sessionId})
                Else
                    ' Exceptions other than faults or ill-formed XML reach the caller directly,
                    ' and no event is raised for them.
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Ends the stats request on the proxy that began it, maps the struct, caches it and
        ''' reports the outcome through GetUserStatsCompleted.
        ''' </summary>
        Private Sub GetUserStatsCallBack(ByVal asr As IAsyncResult)
            Dim xmlRpcAsyncResult As XmlRpcAsyncResult = CType(asr, XmlRpcAsyncResult)
            Dim proxy As EVROVAN.XmlRpc.Interfaces.IUser = DirectCast(xmlRpcAsyncResult.ClientProtocol, EVROVAN.XmlRpc.Interfaces.IUser)
            Dim args As Tuple(Of String, Object) = DirectCast(xmlRpcAsyncResult.AsyncState, Tuple(Of String, Object))

            Try
                Dim result As XmlRpcStruct = proxy.EndGetUserStats(asr)
                Dim stats As UserStats = Mapper.Map(Of XmlRpcStruct, UserStats)(result)
                ' Caching happens only after a successful map, so a mapping failure leaves the
                ' cache untouched and is reported with the exception message.
                SetResultInCache("GetUserStats", stats, Authentication, args.Item1)
                OnGetUserStatsCompleted(New GetUserStatsCompletedEventArgs With {.Error = Nothing, .Result = True, .UserStats = stats, .SessionId = args.Item1, .UserState = args.Item2})

            Catch ex As Exception
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim xmlRpcFault As XmlRpcFaultException = TryCast(ex, XmlRpcFaultException)
                    OnGetUserStatsCompleted(New GetUserStatsCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xmlRpcFault), .Result = False, .SessionId = args.Item1, .UserState = args.Item2})
                ElseIf TypeOf ex Is XmlRpcIllFormedXmlException Then
                    OnGetUserStatsCompleted(New GetUserStatsCompletedEventArgs() With {.Error = New [Error] With {.Code = "21", .Message = "Invalid Session Token"}, .Result = False, .UserState = args.Item2, .SessionId = args.Item1})
                Else
                    ' Any other failure is reported with its message.
                    OnGetUserStatsCompleted(New GetUserStatsCompletedEventArgs() With {.Error = New [Error] With {.Code = "", .Message = ex.Message}, .Result = False, .SessionId = args.Item1, .UserState = args.Item2})
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Raised for cache hits, successes and reported failures. UserStats is set only when
        ''' Result is True.
        ''' </summary>
        Public Event GetUserStatsCompleted As IPartnerService.GetUserStatsCompletedEventHandler Implements IPartnerService.GetUserStatsCompleted

        Protected Sub OnGetUserStatsCompleted(ByVal e As GetUserStatsCompletedEventArgs)
            RaiseEvent GetUserStatsCompleted(Me, e)
        End Sub

#End Region

#Region "GetUserGalleries"

        ''' <summary>
        ''' Get a list of galleries by priority order
        ''' </summary>
        ''' <remarks>Getting the user galleries requires the user to be logged. Obtain his session_id calling the partners.login_user</remarks>
        Public Function GetUserGalleries(ByVal sessionId As String) As IEnumerable(Of Gallery) Implements IPartnerService.GetUserGalleries
            ' Same session-id precondition as the other entry points: Nothing and empty strings
            ' are both rejected.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Dim result As IEnumerable(Of Gallery) = Nothing
            Try
                UserProxy.CookieContainer.Add(New System.Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
                ' The key name "GetUserGalleries" matches the one used by the async path's cache
                ' lookup and store.
                result = Me.ExecuteQuery(Of IEnumerable(Of Gallery))("GetUserGalleries", Function() UserProxy.GetUserGalleries(Authentication, sessionId), Authentication, sessionId)
            Catch ex As Exception
                ' An invalid session is thrown as a TelrolinException with Code "21", as in
                ' GetUserStats.
                If TypeOf ex Is XmlRpcIllFormedXmlException Then
                    Dim telrolinEx As New TelrolinException("Invalid Session Token", ex) With {.Code = "21"}
                    ' Thrown with Code "21" so callers can tell an invalid session apart from
                    ' faults, which go to ManageException.
                    Throw telrolinEx
                Else
                    ManageException(ex)
                End If
            End Try

            ' This is Nothing only if ManageException handled a failure without throwing.
            Return result
        End Function

        Public Sub GetUserGalleriesAsync(ByVal sessionId As String, ByVal userState As Object) Implements IPartnerService.GetUserGalleriesAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Try
                ' Galleries stored by GetUserGalleriesCallBack for this Authentication and session
                ' are returned without a remote call.
                Dim result As IEnumerable(Of Gallery) = GetResultFromCache(Of IEnumerable(Of Gallery))("GetUserGalleries", Authentication, sessionId)
                If result Is Nothing Then
                    UserProxy.CookieContainer.Add(New System.Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
                    ' sessionId and userState travel in the Tuple because the callback has no
                    ' other access to them.
                    UserProxy.BeginGetUserGalleries(Authentication, sessionId, AddressOf Me.GetUserGalleriesCallBack, New Tuple(Of String, Object)(sessionId, userState))
                Else
                    OnGetUserGalleriesCompleted(New GetUserGalleriesCompletedEventArgs With {.Error = Nothing, .Result = True, .SessionId = sessionId, .Galleries = result, .UserState = userState})
                End If
            Catch ex As Exception
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim xmlRpcFault As XmlRpcFaultException = TryCast(ex, XmlRpcFaultException)
                    OnGetUserGalleriesCompleted(New GetUserGalleriesCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xmlRpcFault), .Result = False, .UserState = userState, .SessionId = sessionId})
                ElseIf TypeOf ex Is XmlRpcIllFormedXmlException Then
                    OnGetUserGalleriesCompleted(New GetUserGalleriesCompletedEventArgs() With {.Error = New [Error] With {.Code = "21", .Message = "Invalid Session Token"}, .Result = False, .UserState = userState, .SessionId = sessionId})
                Else
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Ends the gallery request and maps its struct array into Gallery objects before caching
        ''' and reporting them.
        ''' </summary>
        Private Sub GetUserGalleriesCallBack(ByVal asr As IAsyncResult)
            Dim xmlRpcAsyncResult As XmlRpcAsyncResult = CType(asr, XmlRpcAsyncResult)
            Dim proxy As EVROVAN.XmlRpc.Interfaces.IUser = DirectCast(xmlRpcAsyncResult.ClientProtocol, EVROVAN.XmlRpc.Interfaces.IUser)
            Dim args As Tuple(Of String, Object) = DirectCast(xmlRpcAsyncResult.AsyncState, Tuple(Of String, Object))

            Try
                ' The service returns one XmlRpcStruct per gallery, so this is an array rather
                ' than the single struct used for user data and statistics.
                Dim result As XmlRpcStruct() = proxy.EndGetUserGalleries(asr)
                ' The whole array is mapped in one call, which needs an element map from
                ' XmlRpcStruct to Gallery.
                Dim galleries As IEnumerable(Of Gallery) = Mapper.Map(Of XmlRpcStruct(), IEnumerable(Of Gallery))(result)
                ' The mapped collection is cached, so later cache hits hand out this same
                ' collection to handlers.
                Me.SetResultInCache("GetUserGalleries", galleries, Authentication, args.Item1)
                OnGetUserGalleriesCompleted(New GetUserGalleriesCompletedEventArgs With {.Error = Nothing, .Result = True, .Galleries = galleries, .SessionId = args.Item1, .UserState = args.Item2})
            Catch ex As Exception
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim xmlRpcFault As XmlRpcFaultException = TryCast(ex, XmlRpcFaultException)
                    OnGetUserGalleriesCompleted(New GetUserGalleriesCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xmlRpcFault), .Result = False, .SessionId = args.Item1, .UserState = args.Item2})
                ElseIf TypeOf ex Is XmlRpcIllFormedXmlException Then
                    OnGetUserGalleriesCompleted(New GetUserGalleriesCompletedEventArgs() With {.Error = New [Error] With {.Code = "21", .Message = "Invalid Session Token"}, .Result = False, .UserState = args.Item2, .SessionId = args.Item1})
                Else
                    ' Any other failure is reported with its message.
                    OnGetUserGalleriesCompleted(New GetUserGalleriesCompletedEventArgs() With {.Error = New [Error] With {.Code = "", .Message = ex.Message}, .Result = False, .SessionId = args.Item1, .UserState = args.Item2})
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Handlers receive Galleries only when Result is True. Failures carry an Error with either
        ''' a mapped fault, code "21", or an empty code and the exception message.
        ''' </summary>
        Public Event GetUserGalleriesCompleted As IPartnerService.GetUserGalleriesCompletedEventHandler Implements IPartnerService.GetUserGalleriesCompleted

#End Region

    End Class

End Namespace
