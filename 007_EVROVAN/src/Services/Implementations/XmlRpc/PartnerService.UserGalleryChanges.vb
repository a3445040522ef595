' Wraps remote XML-RPC calls for adding media to a user gallery, removing it, deleting a gallery,
' and fetching advanced user statistics. Each synchronous call first adds the session cookie to
' the shared UserProxy and then calls the remote method. It then either reads a status string or
' maps the returned struct with AutoMapper. An ill-formed XML response is rethrown as an
' invalid-session error with code "21", and any other exception goes to ManageException. The async
' variants pass a tuple of their inputs as the Begin state, and the matching callback ends the
' call and raises a Completed event with the result or an Error plus those inputs. The statistics
' calls consult a result cache first and store fresh results in it.
Imports System.Net
Imports System.Diagnostics.Contracts
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.XmlRpc.Interfaces
Imports CookComputing.XmlRpc
Imports EVROVAN.Exceptions
Imports EVROVAN.Entities
Imports AutoMapper

Namespace Services.Implementations.XmlRpc


    Partial Public Class PartnerService
        Inherits BaseService
        Implements IPartnerService

#Region "User Gallery"


        ''' <summary>
        ''' DeleteUserGallery Completed Event
        ''' </summary>
        ''' <remarks></remarks>
        Public Event DeleteUserGalleryCompleted As IPartnerService.DeleteUserGalleryCompletedEventHandler Implements IPartnerService.DeleteUserGalleryCompleted
        ''' <summary>
        ''' On DeleteUserGallery Completed
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Sub OnDeleteUserGalleryCompleted(ByVal e As DeleteUserGalleryCompletedEventArgs)
            ' RaiseEvent does nothing when no handler is attached, so a delete can finish with
            ' nobody told.
            RaiseEvent DeleteUserGalleryCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' Runs when a background gallery delete finishes. The state tuple holds session id,
        ''' gallery id and caller state, in that order. Service faults reach the completed event
        ''' with the mapped Error, any other exception with its message.
        ''' </summary>
        Private Sub DeleteUserGalleryCallBack(asr As IAsyncResult)
            ' The callback recovers the proxy from the async result rather than using UserProxy,
            ' so the End call is made on the same protocol object that began the request.
            Dim asyncResult As XmlRpcAsyncResult = CType(asr, XmlRpcAsyncResult)
            Dim clientProxy As IUser = CType(asyncResult.ClientProtocol, IUser)
            ' This cast runs outside the Try, so a state object that is not this exact three-item
            ' tuple throws out of the callback and no completed event is raised.
            Dim t As Tuple(Of String, String, Object) = CType(asyncResult.AsyncState, Tuple(Of String, String, Object))
            Try
                Dim isSuccess As Boolean = False
                ' Ending the call rethrows here any failure of the remote request, which sends
                ' control to the Catch below.
                Dim result As XmlRpcStruct = clientProxy.EndDeleteUserGallery(asr)
                If result.ContainsKey("deleteUserGallery") Then
                    Dim status As String = result.Item("deleteUserGallery").ToString()
                    ' The comparison ignores case, so "SUCCESS" and "success" both count. Any
                    ' other value, or a missing key, leaves the result False with no Error set.
                    If String.Compare(status, "SUCCESS", True) = 0 Then
                        isSuccess = True
                    End If
                End If
                ' A completed event with Error Nothing and Result False means the server answered
                ' but did not report success, which differs from a failed call.
                OnDeleteUserGalleryCompleted(New DeleteUserGalleryCompletedEventArgs() With {.Error = Nothing, .Result = isSuccess, .UserState = t.Item3, .SessionId = t.Item1, .GalleryId = t.Item2})
            Catch ex As Exception
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim fex As XmlRpcFaultException = CType(ex, XmlRpcFaultException)
                    ' AutoMapper must have a map from XmlRpcFaultException to Error configured, or
                    ' Map throws inside this Catch and the event is never raised.
                    OnDeleteUserGalleryCompleted(New DeleteUserGalleryCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(fex), .Result = False, .GalleryId = t.Item2, .UserState = t.Item3, .SessionId = t.Item1})
                Else
                    ' Non-fault exceptions are reported with their message.
                    OnDeleteUserGalleryCompleted(New DeleteUserGalleryCompletedEventArgs() With {.Error = New [Error] With {.Code = "", .Message = ex.Message}, .Result = False, .GalleryId = t.Item2, .UserState = t.Item3, .SessionId = t.Item1})
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Add To User Gallery Completed Event
        ''' </summary>
        ''' <remarks></remarks>
        Public Event AddToUserGalleryCompleted As IPartnerService.AddToUserGalleryCompletedEventHandler Implements IPartnerService.AddToUserGalleryCompleted
        ''' <summary>
        ''' On Add To User Gallery Completed
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Sub OnAddToUserGalleryCompleted(ByVal e As AddToUserGalleryCompletedEventArgs)
            ' Handlers run on whichever thread raises this, which for the callback below is the
            ' thread that completed the request, not necessarily the caller's.
            RaiseEvent AddToUserGalleryCompleted(Me, e)
        End Sub

        '''<summary>
        ''' Add item to user gallery
        ''' </summary>
        ''' <param name="sessionId">Client session ID</param>
        ''' <param name="mediaId">Media’s ID</param>
        ''' <param name="galleryId">Gallery name, optional for root</param>
        ''' <returns>true = update ok</returns>
        ''' <remarks>required access level 1 (“my space”)</remarks>
        Public Function AddToUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean Implements IPartnerService.AddToUserGallery
            ' An empty or missing session id is rejected before any network work, because it
            ' becomes the session cookie value.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Dim success As Boolean = False
            Try
                ' The session id travels both as a cookie on the shared proxy's container and as
                ' an explicit argument. The cookie is scoped to the service domain and root path,
                ' so it is sent with later calls on this proxy as well.
                UserProxy.CookieContainer.Add(New Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))

                ' A Nothing gallery id is sent as an empty string, which the doc comment describes
                ' as the root gallery.
                Dim result As XmlRpcStruct = UserProxy.AddToUserGallery(Authentication, sessionId, mediaId, If(galleryId Is Nothing, String.Empty, galleryId))
                ' The status is read from a key named after the remote method, and only a
                ' case-insensitive "SUCCESS" yields True.
                If result.ContainsKey("addtousergallery") Then
                    Dim status As String = result.Item("addtousergallery").ToString()
                    If String.Compare(status, "SUCCESS", True) = 0 Then
                        success = True
                    End If
                End If
            Catch ex As Exception
                ' An unparseable response is treated as an expired or invalid session and surfaces
                ' as code "21", wrapping the original exception as the inner one.
                If TypeOf ex Is XmlRpcIllFormedXmlException Then
                    Dim fex As New TelrolinException("Invalid Session Token", ex)
                    fex.Code = "21"
                    Throw fex
                End If
                ' If ManageException returns instead of throwing, success is still False and is
                ' returned as an ordinary failure.
                ManageException(ex)
            End Try
            ' True only when the call completed and the status matched. Every other path that
            ' returns gives False.
            Return success
        End Function


        Public Sub AddToUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object) Implements IPartnerService.AddToUserGalleryAsync
            ' The async variant keeps the same session-id precondition, so a bad id throws at the
            ' call site rather than through the completed event.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Try
                UserProxy.CookieContainer.Add(New Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
                ' The state tuple order is sessionId, mediaId, galleryId, userState.
                ' AddToUserGalleryCallBack reads Item1 to Item4 in that order, so both must change
                ' together.
                UserProxy.BeginAddToUserGallery(Authentication, sessionId, mediaId, If(galleryId Is Nothing, String.Empty, galleryId), AddressOf AddToUserGalleryCallBack, New Tuple(Of String, Integer, String, Object)(sessionId, mediaId, galleryId, userState))
            Catch ex As Exception
                ' A fault raised while starting the request is reported through the completed
                ' event synchronously, on the caller's thread, before this method returns.
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim fex As XmlRpcFaultException = CType(ex, XmlRpcFaultException)
                    OnAddToUserGalleryCompleted(New AddToUserGalleryCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(fex), .Result = False, .UserState = userState, .GalleryId = galleryId, .SessionId = sessionId, .MediaId = mediaId})
                Else
                    ' Any other exception from starting the request propagates to the caller with
                    ' its stack trace kept, and no completed event is raised.
                    Throw
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Completion handler for AddToUserGalleryAsync. It turns the remote reply or failure into
        ''' exactly one AddToUserGalleryCompleted event carrying the original inputs.
        ''' </summary>
        Private Sub AddToUserGalleryCallBack(asr As IAsyncResult)
            Dim asyncResult As XmlRpcAsyncResult = CType(asr, XmlRpcAsyncResult)
            Dim clientProxy As IUser = CType(asyncResult.ClientProtocol, IUser)
            ' As in the delete callback, a state of any other shape fails this cast before the Try
            ' and produces no event.
            Dim t As Tuple(Of String, Integer, String, Object) = CType(asyncResult.AsyncState, Tuple(Of String, Integer, String, Object))
            Try
                Dim isSuccess As Boolean = False
                Dim result As XmlRpcStruct = clientProxy.EndAddToUserGallery(asr)
                If result.ContainsKey("addtousergallery") Then
                    Dim status As String = result.Item("addtousergallery").ToString()
                    If String.Compare(status, "SUCCESS", True) = 0 Then
                        isSuccess = True
                    End If
                End If
                ' GalleryId is the value the caller passed, possibly Nothing, not the empty string
                ' that was sent to the server.
                OnAddToUserGalleryCompleted(New AddToUserGalleryCompletedEventArgs() With {.Error = Nothing, .Result = isSuccess, .UserState = t.Item4, .SessionId = t.Item1, .GalleryId = t.Item3, .MediaId = t.Item2})
            Catch ex As Exception
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim fex As XmlRpcFaultException = CType(ex, XmlRpcFaultException)
                    OnAddToUserGalleryCompleted(New AddToUserGalleryCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(fex), .Result = False, .GalleryId = t.Item3, .UserState = t.Item4, .SessionId = t.Item1, .MediaId = t.Item2})
                Else
                    ' Non-fault failures such as network errors carry an Error whose Code is empty
                    ' and whose Message is the exception's message, so handlers can tell them from
                    ' server faults by Code.
                    OnAddToUserGalleryCompleted(New AddToUserGalleryCompletedEventArgs() With {.Error = New [Error] With {.Code = "", .Message = ex.Message}, .Result = False, .GalleryId = t.Item3, .UserState = t.Item4, .SessionId = t.Item1, .MediaId = t.Item2})
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Remove From User Gallery Completed Event
        ''' </summary>
        ''' <remarks></remarks>
        Public Event RemoveFromUserGalleryCompleted As IPartnerService.RemoveFromUserGalleryCompletedEventHandler Implements IPartnerService.RemoveFromUserGalleryCompleted

        ''' <summary>
        ''' On RemoveFromUserGallery Completed
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Sub OnRemoveFromUserGalleryCompleted(ByVal e As RemoveFromUserGalleryCompletedEventArgs)
            ' Raised from RemoveFromUserGalleryCallBack on completion, or synchronously from
            ' RemoveFromUserGalleryAsync when starting the request hits a fault.
            RaiseEvent RemoveFromUserGalleryCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' Remove item from user gallery
        ''' </summary>
        ''' <param name="sessionId">Client session ID</param>
        ''' <param name="mediaId">Media’s ID</param>
        ''' <param name="galleryId">Gallery name</param>
        ''' <returns>true = update ok</returns>
        ''' <remarks>required access level 1 (“my space”)</remarks>
        Public Function RemoveFromUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean Implements IPartnerService.RemoveFromUserGallery
            ' Mirrors AddToUserGallery step for step, differing only in the remote method and the
            ' status key it reads.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Dim success As Boolean = False
            Try
                UserProxy.CookieContainer.Add(New Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
                ' A Nothing gallery id becomes an empty string here as well.
                Dim result As XmlRpcStruct = UserProxy.RemoveFromUserGallery(Authentication, sessionId, mediaId, If(galleryId Is Nothing, String.Empty, galleryId))
                If result.ContainsKey("removefromusergallery") Then
                    Dim status As String = result.Item("removefromusergallery").ToString()
                    If String.Compare(status, "SUCCESS", True) = 0 Then
                        success = True
                    End If
                End If
            Catch ex As Exception
                ' The same ill-formed-response translation to code "21" applies as in the add
                ' call.
                If TypeOf ex Is XmlRpcIllFormedXmlException Then
                    Dim fex As New TelrolinException("Invalid Session Token", ex)
                    fex.Code = "21"
                    Throw fex
                End If
                ' When ManageException returns, the method falls through and reports False.
                ManageException(ex)
            End Try
            Return success
        End Function
        ''' <summary>
        ''' Starts a background removal. The outcome arrives only through
        ''' RemoveFromUserGalleryCompleted, except for non-fault startup errors, which are thrown.
        ''' </summary>
        Public Sub RemoveFromUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object) Implements IPartnerService.RemoveFromUserGalleryAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Try
                UserProxy.CookieContainer.Add(New Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
                ' The state tuple layout must stay identical to the cast in
                ' RemoveFromUserGalleryCallBack.
                UserProxy.BeginRemoveFromUserGallery(Authentication, sessionId, mediaId, If(galleryId Is Nothing, String.Empty, galleryId), AddressOf RemoveFromUserGalleryCallBack, New Tuple(Of String, Integer, String, Object)(sessionId, mediaId, galleryId, userState))
            Catch ex As Exception
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim fex As XmlRpcFaultException = CType(ex, XmlRpcFaultException)
                    OnRemoveFromUserGalleryCompleted(New RemoveFromUserGalleryCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(fex), .Result = False, .UserState = userState, .GalleryId = galleryId, .SessionId = sessionId, .MediaId = mediaId})
                Else
                    ' Non-fault startup errors are rethrown unchanged, so no completed event
                    ' follows them.
                    Throw
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Runs when the background removal finishes. Its result logic matches the add callback,
        ''' but it reads the removefromusergallery key.
        ''' </summary>
        Private Sub RemoveFromUserGalleryCallBack(asr As IAsyncResult)
            Dim asyncResult As XmlRpcAsyncResult = CType(asr, XmlRpcAsyncResult)
            Dim clientProxy As IUser = CType(asyncResult.ClientProtocol, IUser)
            ' Item1 is the session id, Item2 the media id, Item3 the gallery id as passed, and
            ' Item4 the caller state.
            Dim t As Tuple(Of String, Integer, String, Object) = CType(asyncResult.AsyncState, Tuple(Of String, Integer, String, Object))
            Try
                Dim isSuccess As Boolean = False
                Dim result As XmlRpcStruct = clientProxy.EndRemoveFromUserGallery(asr)
                If result.ContainsKey("removefromusergallery") Then
                    Dim status As String = result.Item("removefromusergallery").ToString()
                    If String.Compare(status, "SUCCESS", True) = 0 Then
                        isSuccess = True
                    End If
                End If
                OnRemoveFromUserGalleryCompleted(New RemoveFromUserGalleryCompletedEventArgs() With {.Error = Nothing, .Result = isSuccess, .UserState = t.Item4, .SessionId = t.Item1, .GalleryId = t.Item3, .MediaId = t.Item2})
            Catch ex As Exception
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim fex As XmlRpcFaultException = CType(ex, XmlRpcFaultException)
                    OnRemoveFromUserGalleryCompleted(New RemoveFromUserGalleryCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(fex), .Result = False, .GalleryId = t.Item3, .UserState = t.Item4, .SessionId = t.Item1, .MediaId = t.Item2})
                Else
                    OnRemoveFromUserGalleryCompleted(New RemoveFromUserGalleryCompletedEventArgs() With {.Error = New [Error] With {.Code = "", .Message = ex.Message}, .Result = False, .GalleryId = t.Item3, .UserState = t.Item4, .SessionId = t.Item1, .MediaId = t.Item2})
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Get User Advanced Stats (Synchronous)
        ''' </summary>
        ''' <param name="sessionId">Client session ID</param>
        ''' <param name="type">type of data reported</param>
        ''' <param name="range">
        ''' time range for data extraction
        ''' </param>
        ''' <param name="period">
        ''' defines step interval used to round time
        ''' bounds</param>
        ''' <returns>User Stats Information</returns>
        ''' <remarks>
        ''' required access level 1 (“my space”)
        ''' </remarks>
        Public Function GetUserAdvancedStats(ByVal sessionId As String, _
                                             ByVal type As UserStatsType, _
                                             ByVal range As UserStatsTimeRange, _
                                             ByVal period As UserStatsDatePeriod) As UserAdvancedStats Implements IPartnerService.GetUserAdvancedStats
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Dim success As UserAdvancedStats = Nothing
            Try
                ' The cache lookup uses the method name, credentials and every query parameter,
                ' with Nothing in the two date positions, before any network call.
                success = GetResultFromCache(Of UserAdvancedStats)("GetUserAdvancedStats", Authentication, sessionId, type, range, period, Nothing, Nothing)
                ' Only a miss reaches the server. A cached result returns without touching the
                ' cookie container.
                If success Is Nothing Then
                    UserProxy.CookieContainer.Add(New Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
                    Dim result As XmlRpcStruct
                    ' The enum arguments are converted to the strings the remote method expects
                    ' before sending.
                    result = UserProxy.GetUserAdvancedStats(Authentication, sessionId, UserStatsTypes.GetTypeString(type), UserStatsTimeRanges.GetString(range), UserStatsDatePeriods.GetString(period))
                    ' Type and range go into the mapping alongside the raw struct because the
                    ' struct alone does not carry them, and the mapper uses them to build the
                    ' stats object.
                    success = Mapper.Map(Of Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange), UserAdvancedStats)(New Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange)(result, type, range))
                    ' The result is stored under the same argument layout used for the lookup, so
                    ' an identical later call hits the cache.
                    SetResultInCache("GetUserAdvancedStats", success, Authentication, sessionId, type, range, period, Nothing, Nothing)
                End If
            Catch ex As Exception
                ' An unparseable stats response is also reported as an invalid session with code
                ' "21".
                If TypeOf ex Is XmlRpcIllFormedXmlException Then
                    Dim fex As New TelrolinException("Invalid Session Token", ex)
                    fex.Code = "21"
                    Throw fex
                End If
                ' If ManageException returns, the method returns Nothing, which callers must treat
                ' as no data.
                ManageException(ex)
            End Try
            ' Returns either the cached object or the freshly mapped one.
            Return success
        End Function

        ''' <summary>
        ''' Get User Advanced Stats between two dates (Synchronous)
        ''' </summary>
        ''' <param name="sessionId">Client session ID</param>
        ''' <param name="type">type of data reported</param>
        ''' <param name="range">time range for data extraction</param>
        ''' <param name="startDate">start date for data extraction (format: yyyy-mm-dd)</param>
        ''' <param name="endDate">end date for data extraction (format: yyyy-mm-dd)</param>
        ''' <returns>User advanced stats by type</returns>
        ''' <remarks>
        ''' required access level 1 (“my space”)</remarks>
        Public Function GetUserAdvancedStats(ByVal sessionId As String, _
                                             ByVal type As UserStatsType, _
                                             ByVal range As UserStatsTimeRange, _
                                             ByVal startDate As Date, _
                                             ByVal endDate As Date) As UserAdvancedStats Implements IPartnerService.GetUserAdvancedStats
            ' This overload asks for stats between explicit dates instead of a rounding period.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            ' Equal start and end dates pass this check, so a single-day query is allowed.
            Contract.Requires(Of ArgumentException)(startDate <= endDate, "StartDate must be less than End Date.")
            Dim success As UserAdvancedStats = Nothing
            Try
                ' Here the period position holds Nothing and the dates fill the last two
                ' positions, so this overload shares the method name but builds its lookup from a
                ' different argument set.
                success = GetResultFromCache(Of UserAdvancedStats)("GetUserAdvancedStats", Authentication, sessionId, type, range, Nothing, startDate, endDate)
                If success Is Nothing Then
                    UserProxy.CookieContainer.Add(New Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
                    Dim result As XmlRpcStruct
                    ' Only the calendar date is sent. The time of day is dropped, and MM gives the
                    ' month where mm would give minutes.
                    Dim start = startDate.ToString("yyyy-MM-dd")
                    Dim [end] = endDate.ToString("yyyy-MM-dd")

                    ' An empty string fills the period argument of the remote call, since the date
                    ' bounds replace it.
                    result = UserProxy.GetUserAdvancedStatsByDates(Authentication, sessionId, UserStatsTypes.GetTypeString(type), UserStatsTimeRanges.GetString(range), String.Empty, start, [end])
                    success = Mapper.Map(Of Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange), UserAdvancedStats)(New Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange)(result, type, range))
                    ' The original Date values, not the formatted strings, form the cache entry,
                    ' matching the lookup above.
                    SetResultInCache("GetUserAdvancedStats", success, Authentication, sessionId, type, range, Nothing, startDate, endDate)
                End If
            Catch ex As Exception
                If TypeOf ex Is XmlRpcIllFormedXmlException Then
                    Dim fex As New TelrolinException("Invalid Session Token", ex)
                    fex.Code = "21"
                    Throw fex
                End If
                ManageException(ex)
            End Try
            ' Returns Nothing only when ManageException swallowed a failure. Otherwise the mapped
            ' stats are returned.
            Return success
        End Function

#End Region
#Region "Others"

#End Region


    End Class

End Namespace
