' Partner-service calls for media comps, media galleries and user login and logout over XML-RPC,
' most with a blocking form and an event-based async form. Each async form starts a Begin call
' with a Tuple holding the request key and the caller's userState. The matching callback reads
' that Tuple back from XmlRpcAsyncResult.AsyncState, finishes with the End call, maps the
' XmlRpcStruct through AutoMapper and raises the matching Completed event. Comps, galleries and
' URL downloads use a result cache keyed by an operation name plus argument values, so a cached
' comp completes without a remote call. XML-RPC faults reach async callers as mapped Error values
' in the event args.
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.Exceptions
Imports EVROVAN.Entities

Imports EVROVAN.XmlRpc.Interfaces
Imports CookComputing.XmlRpc
Imports System.Net
Imports System.Diagnostics.Contracts
Imports AutoMapper

Namespace Services.Implementations.XmlRpc

    Partial Public Class PartnerService
        Inherits BaseService
        Implements IPartnerService

        ''' <summary>
        ''' Proxy for the blocking and Begin comp calls; the callbacks do not read this property and
        ''' instead use the proxy taken from XmlRpcAsyncResult.ClientProtocol.
        ''' </summary>
        Protected Property MediaDataProxy As EVROVAN.XmlRpc.Interfaces.IMediaData

        ''' <summary>
        ''' Completion callback for the galleries request. The End call must run before anything is
        ''' cached or raised. XML-RPC faults turn into a failed completed event with the mapped
        ''' Error; any other exception into one with its message and an empty code.
        ''' </summary>
        Private Sub GetMediaGalleriesCallBack(ByVal asr As System.IAsyncResult)
            Dim xrar As XmlRpcAsyncResult = CType(asr, XmlRpcAsyncResult)
            ' End is called on the same client object that issued the Begin, recovered from the
            ' async result.
            Dim proxy As IMediaData = CType(xrar.ClientProtocol, IMediaData)

            ' Item1 is the media id, Item2 and Item3 only feed the cache key, and Item4 is the
            ' caller's userState; whoever begins this request must pass exactly this Tuple shape,
            ' or this cast fails outside the Try and no completed event is raised.
            Dim state As Tuple(Of Integer, Integer, SearchThumbnailSize, Object) = CType(xrar.AsyncState, Tuple(Of Integer, Integer, SearchThumbnailSize, Object))

            Try
                Dim response = proxy.EndGetMediaGalleries(asr)

                'Convert response to gallery object
                Dim galleries As IEnumerable(Of Gallery) = Mapper.Map(Of XmlRpcStruct(), IEnumerable(Of EVROVAN.Entities.Gallery))(response)

                'Store result in cache
                Me.SetResultInCache("GetMediaGalleries", galleries, Authentication, state.Item1, state.Item2, state.Item3)

                'Notify caller
                Me.OnGetMediaGalleriesCompleted(New GetMediaGalleriesCompletedEventArgs With {
                     .Error = Nothing, .Result = True, .Galleries = galleries, .MediaId = state.Item1, .UserState = state.Item4})

            Catch ex As Exception

                If TypeOf (ex) Is XmlRpcFaultException Then
                    Dim faultEx As CookComputing.XmlRpc.XmlRpcFaultException = CType(ex, CookComputing.XmlRpc.XmlRpcFaultException)
                    Me.OnGetMediaGalleriesCompleted(New GetMediaGalleriesCompletedEventArgs With
                    {
                       .Error = Mapper.Map(Of CookComputing.XmlRpc.XmlRpcFaultException, [Error])(faultEx),
                       .Result = False,
                       .MediaId = state.Item1,
                       .UserState = state.Item4
                    })
                Else
                    OnGetMediaGalleriesCompleted(New GetMediaGalleriesCompletedEventArgs With
                    {
                       .Error = New [Error] With {.Code = "", .Message = ex.Message},
                       .Result = False,
                       .MediaId = state.Item1,
                       .UserState = state.Item4
                    })
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Raised on whatever thread runs the callback, which is not necessarily the thread that
        ''' started the request.
        ''' </summary>
        Public Event GetMediaGalleriesCompleted As IPartnerService.GetMediaGalleriesCompletedEventHandler Implements IPartnerService.GetMediaGalleriesCompleted

        Protected Sub OnGetMediaGalleriesCompleted(ByVal e As GetMediaGalleriesCompletedEventArgs)
            RaiseEvent GetMediaGalleriesCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' Blocking comp fetch. ExecuteQuery receives the operation name, a lambda that makes the
        ''' proxy call, and the key parts Authentication and mediaId. If ManageException returns
        ''' instead of throwing, Nothing is returned.
        ''' </summary>
        Public Function GetMediaComp(ByVal mediaId As Integer) As Image Implements IPartnerService.GetMediaComp
            ' A mediaId of 0 or below fails with ArgumentException before any cache lookup or
            ' remote call.
            Contract.Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")
            Dim comp As Image = Nothing
            Try
                comp = ExecuteQuery(Of Image)("GetMediaComp", Function() MediaDataProxy.GetMediaComp(Authentication, mediaId),
                                                   Authentication, mediaId)
            Catch ex As Exception
                ManageException(ex)
            End Try

            Return comp
        End Function

        Public Sub GetMediaCompAsync(ByVal mediaId As Integer, ByVal userState As Object) Implements IPartnerService.GetMediaCompAsync
            Contract.Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")

            Try
                ' Uses the same operation name and key parts as SetResultInCache in
                ' GetMediaCompCallBack, so a comp stored by an earlier async completion is found
                ' here.
                Dim cachedResponse As Image = GetResultFromCache(Of Image)("GetMediaComp", Authentication, mediaId)
                If cachedResponse Is Nothing Then
                    ' The Tuple(mediaId, userState) built here is the shape GetMediaCompCallBack
                    ' casts AsyncState back to; changing one means changing the other.
                    MediaDataProxy.BeginGetMediaComp(Authentication, mediaId, AddressOf GetMediaCompCallBack, New Tuple(Of Integer, Object)(mediaId, userState))
                Else
                    ' Cache hit: the completed event is raised before this method returns, on the
                    ' caller's thread, and no remote call is made.
                    OnGetMediaCompCompleted(New GetMediaCompCompletedEventArgs With {
                            .Error = Nothing, .Result = True, .MediaId = mediaId, .Image = cachedResponse, .UserState = userState
                    })
                End If
            Catch ex As Exception

                ' Only a fault thrown while starting the request becomes a failed event here; any
                ' other exception propagates to the caller of GetMediaCompAsync.
                If TypeOf (ex) Is XmlRpcFaultException Then
                    Dim faultEx As CookComputing.XmlRpc.XmlRpcFaultException = CType(ex, CookComputing.XmlRpc.XmlRpcFaultException)
                    OnGetMediaCompCompleted(New GetMediaCompCompletedEventArgs With
                    {
                       .Error = Mapper.Map(Of CookComputing.XmlRpc.XmlRpcFaultException, [Error])(faultEx),
                       .Result = False,
                       .UserState = userState,
                       .MediaId = mediaId
                    })
                Else
                    Throw
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Completion of BeginGetMediaComp: ends the call, maps the struct to an Image, caches it
        ''' under the media id and raises GetMediaCompCompleted with Result True. Every failure
        ''' inside the Try also raises the event, with Result False.
        ''' </summary>
        Private Sub GetMediaCompCallBack(ByVal asr As System.IAsyncResult)
            Dim xrar As XmlRpcAsyncResult = CType(asr, XmlRpcAsyncResult)
            Dim proxy As IMediaData = CType(xrar.ClientProtocol, IMediaData)

            Dim state As Tuple(Of Integer, Object) = CType(xrar.AsyncState, Tuple(Of Integer, Object))

            Try
                ' If End or the mapping throws, nothing is cached, so the next GetMediaCompAsync
                ' for this id goes back to the server.
                Dim response = proxy.EndGetMediaComp(asr)

                'Convert response to image object
                Dim comp As Image = Mapper.Map(Of XmlRpcStruct, Image)(response)

                'Store result in cache
                Me.SetResultInCache("GetMediaComp", comp, Authentication, state.Item1)

                'Notify caller
                Me.OnGetMediaCompCompleted(New GetMediaCompCompletedEventArgs With {
                     .Error = Nothing, .Result = True, .Image = comp, .MediaId = state.Item1, .UserState = state.Item2})

            Catch ex As Exception

                If TypeOf (ex) Is XmlRpcFaultException Then
                    Dim faultEx As CookComputing.XmlRpc.XmlRpcFaultException = CType(ex, CookComputing.XmlRpc.XmlRpcFaultException)
                    Me.OnGetMediaCompCompleted(New GetMediaCompCompletedEventArgs With
                                            {
                                               .Error = Mapper.Map(Of CookComputing.XmlRpc.XmlRpcFaultException, [Error])(faultEx),
                                               .Result = False,
                                               .MediaId = state.Item1, .UserState = state.Item2
                                           })
                Else
                    ' Non-fault failures, such as transport or mapping errors, carry only the
                    ' exception message with an empty Code.
                    OnGetMediaCompCompleted(New GetMediaCompCompletedEventArgs With
                                            {
                                               .Error = New [Error] With {.Code = "", .Message = ex.Message},
                                               .Result = False,
                                               .MediaId = state.Item1, .UserState = state.Item2
                                           })
                End If

            End Try

        End Sub

        Public Event GetMediaCompCompleted As IPartnerService.GetMediaCompCompletedEventHandler Implements IPartnerService.GetMediaCompCompleted

        Protected Sub OnGetMediaCompCompleted(ByVal e As GetMediaCompCompletedEventArgs)
            RaiseEvent GetMediaCompCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' Raised from the thread-pool worker started by GetMediaCompFromMediaUrlAsync.
        ''' </summary>
        Public Event GetMediaCompFromMediaUrlCompleted As IPartnerService.GetMediaCompFromMediaUrlCompletedEventHandler Implements IPartnerService.GetMediaCompFromMediaUrlCompleted

        ''' <summary>
        ''' A plain HTTP GET of the comp's URL, cached by URL. A body starting with "Bad" is the
        ''' service's error 101 rather than image data.
        ''' </summary>
        Public Function GetMediaCompFromMediaUrl(url As String) As Byte() Implements IPartnerService.GetMediaCompFromMediaUrl
            ' Keyed by the URL alone, without Authentication, so a given URL reuses its downloaded
            ' bytes whatever the credentials.
            Dim imageArray = GetResultFromCache(Of Byte())("GetMediaCompFromMediaUrl", url)
            If imageArray Is Nothing Then
                imageArray = New WebClient().DownloadData(url)
                ' Example: a body whose first three bytes read "Bad" throws with code 101; a
                ' 2-byte body skips the check and is returned as data.
                If imageArray.Length >= 3 AndAlso Encoding.ASCII.GetString(imageArray, 0, 3) = "Bad" Then
                    ' Code is set on the exception as well as used for the message, so the async
                    ' path can copy it into Error.Code.
                    Throw New TelrolinException(Utilities.TelrolinErrorMessages.GetMessageByErrorCode("101")) With {.Code = "101"}
                End If
                ' Only bodies that passed the check are cached, so an error body is downloaded
                ' again on the next call.
                SetResultInCache("GetMediaCompFromMediaUrl", imageArray, url)
            End If
            Return imageArray
        End Function

        ''' <summary>
        ''' Runs the blocking URL fetch on a thread-pool worker and raises the completed event from
        ''' that worker; the method itself returns at once.
        ''' </summary>
        Public Sub GetMediaCompFromMediaUrlAsync(url As String, userState As Object) Implements IPartnerService.GetMediaCompFromMediaUrlAsync
            Threading.ThreadPool.QueueUserWorkItem(
                Sub()
                    ' Url and UserState are set before the fetch so that a failed completion still
                    ' identifies its request.
                    Dim e As New GetMediaCompFromMediaUrlCompletedEventArgs With {.Url = url, .UserState = userState}
                    Try
                        ' Result is set True only after the fetch returns bytes; on a caught
                        ' exception it keeps its initial value and Error is filled instead.
                        e.ImageArray = GetMediaCompFromMediaUrl(url)
                        e.Result = True
                    Catch ex As TelrolinException
                        e.Error = New [Error] With {.Code = ex.Code, .Message = ex.Message}
                    Catch ex As WebException
                        e.Error = New [Error] With {.Code = "", .Message = ex.Message}
                    End Try
                    RaiseEvent GetMediaCompFromMediaUrlCompleted(Me, e)
                End Sub)
        End Sub

        ''' <summary>
        ''' Blocking login. Returns the session_id string from the response, or Nothing when the key
        ''' is missing or its value is blank, or when ManageException returns without throwing.
        ''' </summary>
        Public Function LoginUser(ByVal username As String, ByVal password As String) As String Implements IPartnerService.LoginUser
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(username), "Username must be not null!")
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(password), "Password must be not null!")

            Dim sessionId As String = Nothing
            Try

                Dim resp As XmlRpcStruct = UserProxy.LoginUser(Authentication, username, password)
                If resp.ContainsKey("session_id") Then
                    Dim sid As String = resp.Item("session_id").ToString()
                    ' A whitespace-only value such as "   " is treated like a missing key and
                    ' leaves sessionId Nothing.
                    If Not String.IsNullOrWhiteSpace(sid) Then
                        sessionId = sid
                    End If
                End If

            Catch ex As Exception
                ManageException(ex)
            End Try

            Return sessionId

        End Function


        ''' <summary>
        ''' Starts an async login. The Tuple(username, userState) passed here is what
        ''' LoginUserCallBack reads from AsyncState.
        ''' </summary>
        Public Sub LoginUserAsync(ByVal username As String, ByVal password As String, ByVal userState As Object) Implements IPartnerService.LoginUserAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(username), "Username must be not null!")
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(password), "Password must be not null!")

            Try
                UserProxy.BeginLoginUser(Authentication, username, password, AddressOf LoginUserCallBack, New Tuple(Of String, Object)(username, userState))

            Catch ex As Exception

                ' Only a fault raised while starting the call is turned into a failed event; other
                ' exceptions are rethrown to the caller.
                If TypeOf (ex) Is XmlRpcFaultException Then
                    Dim faultEx As XmlRpcFaultException = CType(ex, XmlRpcFaultException)
                    OnLoginUserCompleted(New LoginUserCompletedEventArgs With
                    {
                       .Error = Mapper.Map(Of CookComputing.XmlRpc.XmlRpcFaultException, [Error])(faultEx),
                       .Result = False,
                       .UserState = userState,
                       .Username = username,
                       .SessionId = Nothing
                    })
                Else
                    Throw
                End If

            End Try
        End Sub

        Private Sub LoginUserCallBack(ByVal asr As System.IAsyncResult)
            Dim xrar As XmlRpcAsyncResult = CType(asr, XmlRpcAsyncResult)
            Dim proxy As IUser = CType(xrar.ClientProtocol, IUser)

            ' Despite its name this holds the whole state Tuple: Item1 is the username and Item2
            ' the caller's userState.
            Dim Username As Tuple(Of String, Object) = CType(xrar.AsyncState, Tuple(Of String, Object))

            Try
                Dim sessionId As String = Nothing
                Dim response As XmlRpcStruct = proxy.EndLoginUser(asr)


                ' A response without session_id leaves sessionId Nothing, which makes Result False
                ' below even though Error is Nothing.
                If response.ContainsKey("session_id") Then
                    sessionId = response.Item("session_id").ToString
                End If

                'Notify caller
                Me.OnLoginUserCompleted(New LoginUserCompletedEventArgs With {
                     .Error = Nothing,
                     .Result = Not String.IsNullOrEmpty(sessionId),
                     .Username = Username.Item1,
                     .UserState = Username.Item2,
                     .SessionId = sessionId
                })

            Catch ex As Exception

                If TypeOf (ex) Is XmlRpcFaultException Then
                    Dim faultEx As XmlRpcFaultException = CType(ex, XmlRpcFaultException)
                    Me.OnLoginUserCompleted(New LoginUserCompletedEventArgs With
                                                {
                                                   .Error = Mapper.Map(Of XmlRpcFaultException, [Error])(faultEx),
                                                   .Result = False,
                                                   .Username = Username.Item1,
                                                   .UserState = Username.Item2,
                                                   .SessionId = Nothing
                                               })
                Else
                    ' Non-fault failures, e.g. transport errors from End, carry the message with
                    ' an empty Code and no session id.
                    OnLoginUserCompleted(New LoginUserCompletedEventArgs With
                                                {
                                                   .Error = New [Error] With {.Code = "", .Message = ex.Message},
                                                   .Result = False,
                                                   .Username = Username.Item1,
                                                   .UserState = Username.Item2,
                                                   .SessionId = Nothing
                                               })
                End If

            End Try
        End Sub

        Public Event LoginUserCompleted As IPartnerService.LoginUserCompletedEventHandler Implements IPartnerService.LoginUserCompleted
        Protected Sub OnLoginUserCompleted(ByVal e As LoginUserCompletedEventArgs)
            RaiseEvent LoginUserCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' Blocking logout. Returns True only when the response has a "logout" entry equal to
        ''' "success", compared ignoring case.
        ''' </summary>
        Public Function LogoutUser(ByVal sessionId As String) As Boolean Implements IPartnerService.LogoutUser
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Dim success As Boolean = False

            Try
                Dim response As XmlRpcStruct = UserProxy.LogoutUser(Authentication, sessionId)
                If response.ContainsKey("logout") Then
                    Dim result As String = response.Item("logout").ToString
                    ' Example: "SUCCESS" gives True, while "failed" or a missing "logout" key
                    ' leaves success False.
                    If String.Compare(result, "success", True) = 0 Then
                        success = True
                    End If

                End If

            Catch ex As Exception
                ManageException(ex)
            End Try

            Return success

        End Function

        ''' <summary>
        ''' Starts an async logout. The Tuple(sessionId, userState) passed here is read back in
        ''' LogoutUserCallBack.
        ''' </summary>
        Public Sub LogoutUserAsync(ByVal sessionId As String, ByVal userState As Object) Implements IPartnerService.LogoutUserAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Try
                UserProxy.BeginLogoutUser(Authentication, sessionId, AddressOf LogoutUserCallBack, New Tuple(Of String, Object)(sessionId, userState))

            Catch ex As Exception

                ' Only a fault raised while starting the call becomes a failed event; any other
                ' exception reaches the caller.
                If TypeOf (ex) Is XmlRpcFaultException Then
                    Dim faultEx As XmlRpcFaultException = CType(ex, XmlRpcFaultException)
                    OnLogoutUserCompleted(New LogoutUserCompletedEventArgs With
                    {
                       .Error = Mapper.Map(Of CookComputing.XmlRpc.XmlRpcFaultException, [Error])(faultEx),
                       .Result = False,
                       .SessionId = sessionId,
                       .UserState = userState
                    })
                Else
                    Throw
                End If
            End Try
        End Sub

        Private Sub LogoutUserCallBack(ByVal asr As System.IAsyncResult)
            Dim xrar As XmlRpcAsyncResult = CType(asr, XmlRpcAsyncResult)
            Dim proxy As IUser = CType(xrar.ClientProtocol, IUser)

            ' The state Tuple: Item1 is the session id and Item2 the caller's userState.
            Dim sessionId As Tuple(Of String, Object) = CType(xrar.AsyncState, Tuple(Of String, Object))

            Try
                Dim success As Boolean = False
                Dim response As XmlRpcStruct = proxy.EndLogoutUser(asr)

                ' Same success rule as LogoutUser: a "logout" value of "success" in any letter
                ' case.
                If response.ContainsKey("logout") Then
                    Dim result As String = response.Item("logout").ToString
                    If String.Compare(result, "success", True) = 0 Then
                        success = True
                    End If
                End If

                ' A response without a success value still raises with Error Nothing and Result
                ' False; a fault instead sets Error, which is how the two outcomes differ.
                Me.OnLogoutUserCompleted(New LogoutUserCompletedEventArgs With {
                     .Error = Nothing, .Result = success, .SessionId = sessionId.Item1, .UserState = sessionId.Item2
                })

            Catch ex As Exception

                If TypeOf (ex) Is XmlRpcFaultException Then
                    Dim faultEx As XmlRpcFaultException = CType(ex, XmlRpcFaultException)
                    Me.OnLogoutUserCompleted(New LogoutUserCompletedEventArgs With
                    {
                       .Error = Mapper.Map(Of CookComputing.XmlRpc.XmlRpcFaultException, [Error])(faultEx),
                       .Result = False,
                       .SessionId = sessionId.Item1,
                       .UserState = sessionId.Item2
                    })
                Else
                    OnLogoutUserCompleted(New LogoutUserCompletedEventArgs With
                    {
                       .Error = New [Error] With {.Code = "", .Message = ex.Message},
                       .Result = False,
                       .SessionId = sessionId.Item1,
                       .UserState = sessionId.Item2
                    })
                End If

            End Try

        End Sub

        Public Event LogoutUserCompleted As IPartnerService.LogoutUserCompletedEventHandler Implements IPartnerService.LogoutUserCompleted

        Protected Sub OnLogoutUserCompleted(ByVal e As LogoutUserCompletedEventArgs)
            RaiseEvent LogoutUserCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' Blocking fetch of the user data for a session id through ExecuteQuery, keyed by
        ''' Authentication and sessionId.
        ''' </summary>
        Public Function GetUserData(ByVal sessionId As String) As UserData Implements IPartnerService.GetUserData
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Dim userData As UserData = Nothing
            Try
                ' The session id is also sent as a PHPSESSID cookie on UserProxy's container, so
                ' the request carries it as a cookie as well as an argument.
                UserProxy.CookieContainer.Add(New Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
                userData = ExecuteQuery(Of UserData)("GetUserData", Function() UserProxy.GetUserData(Authentication, sessionId), Authentication, sessionId)

            Catch ex As Exception

                ' Ill-formed XML in the response is reported as "Invalid Session Token" with code
                ' "21" and the original exception as its inner exception; this is thrown before
                ' ManageException sees it.
                If TypeOf (ex) Is CookComputing.XmlRpc.XmlRpcIllFormedXmlException Then
                    Dim clientEx As New TelrolinException("Invalid Session Token", ex)
                    clientEx.Code = "21"
                    Throw clientEx
                End If
                ' All other exceptions go to ManageException, and if it returns, userData stays
                ' Nothing.
                ManageException(ex)
            End Try

            Return userData
        End Function

    End Class

End Namespace
