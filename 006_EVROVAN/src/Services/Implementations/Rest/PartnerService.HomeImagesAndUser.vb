' Serves several asynchronous partner-service requests: media bytes by URL, home-page images for a
' language, user login, and user data and statistics for a session. Each Async method except login
' first checks the result cache and, on a hit, raises its Completed event at once; on a miss it
' passes a URL, a callback and a tuple of (key value, caller state) to _Requester. The matching
' callback unpacks that tuple, parses the response, maps it into an entity, stores it in the cache
' under the same key used for the lookup, and raises the Completed event. Every failure that is
' reported goes through the same event with Result False and an Error; exceptions other than
' WebException are rethrown.
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Utilities

Namespace Services.Implementations.Rest

    Partial Public Class PartnerService
        Inherits BaseService
        Implements EVROVAN.Services.Interfaces.IPartnerService

#Region "GetMediaCompFromMediaIdAsync"
#Region "GetMediaCompFromMediaUrlAsync"
        ''' <summary>
        ''' Raised once per media request. It fires from GetMediaCompFromMediaUrlAsyncCallback
        ''' whether the download succeeded or failed, so subscribers must check Result and Error
        ''' before using ImageArray.
        ''' </summary>
        Public Event GetMediaCompFromMediaUrlCompleted As EVROVAN.Services.Interfaces.IPartnerService.GetMediaCompFromMediaUrlCompletedEventHandler Implements EVROVAN.Services.Interfaces.IPartnerService.GetMediaCompFromMediaUrlCompleted

        ''' <summary>
        ''' Handles the raw byte response for a media URL. stateObject must be a Tuple(Of String,
        ''' Object) holding the requested URL and the caller's state; any other shape makes the
        ''' DirectCast throw before an event is raised.
        ''' </summary>
        Private Sub GetMediaCompFromMediaUrlAsyncCallback(responseArray As Byte(), ex As Exception, stateObject As Object)
            Dim state = DirectCast(stateObject, Tuple(Of String, Object))
            If ex Is Nothing Then
                If responseArray IsNot Nothing Then
                    ' A body that begins with this fixed three-byte marker is treated as a
                    ' server-side failure and not as image data. Both length checks matter: a one-
                    ' or two-byte body skips this test and is cached and returned as an image.
                    If (responseArray.Length >= 3) AndAlso ((responseArray(0) = &H42) And (responseArray(1) = &H61) And (responseArray(2) = &H64)) Then
                        ' Marker responses report error code "101" with its looked-up message and
                        ' are not cached, so a later request for the same URL goes back to the
                        ' server.
                        OnGetMediaCompFromMediaUrlCompleted(New GetMediaCompFromMediaUrlCompletedEventArgs() _
                                                      With {.Error = New [Error]() With {.Code = "101", .Message = TelrolinErrorMessages.GetMessageByErrorCode("101")},
                                                            .UserState = state.Item2,
                                                            .Result = False,
                                                            .ImageArray = Nothing,
                                                            .Url = state.Item1})
                    Else
                        ' Caches the bytes under the method name plus the URL in state.Item1, so
                        ' only successful downloads are stored for later lookups.
                        SetResultInCache("GetMediaCompFromMediaUrl", state.Item1, responseArray)
                        OnGetMediaCompFromMediaUrlCompleted(New GetMediaCompFromMediaUrlCompletedEventArgs() _
                                                        With {.Error = Nothing,
                                                        .UserState = state.Item2,
                                                        .Result = True,
                                                        .ImageArray = responseArray,
                                                        .Url = state.Item1})
                    End If
                Else
                    ' A null body with no exception is reported with an empty error code and the
                    ' default message.
                    OnGetMediaCompFromMediaUrlCompleted(New GetMediaCompFromMediaUrlCompletedEventArgs() _
                                                With {.Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()},
                                                .UserState = state.Item2,
                                                .Result = False,
                                                .ImageArray = Nothing,
                                                .Url = state.Item1})
                End If
            ElseIf TypeOf ex Is Net.WebException Then
                Dim wx = DirectCast(ex, Net.WebException)
                ' Transport failures become a failed event whose Error is built from the
                ' WebException, so callers see them as results and not as exceptions.
                OnGetMediaCompFromMediaUrlCompleted(New GetMediaCompFromMediaUrlCompletedEventArgs() _
                                                    With {.Error = CreateErrorFromWebException(wx),
                                                    .Result = False,
                                                    .UserState = state.Item2,
                                                    .ImageArray = Nothing,
                                                    .Url = state.Item1})
            Else
                ' Any other exception escapes this callback and goes to whatever invoked it, and
                ' no Completed event is raised for that request.
                Throw ex
            End If
        End Sub

        ''' <summary>
        ''' Single raise point for the media event. Every branch of the callback goes through here.
        ''' </summary>
        Protected Sub OnGetMediaCompFromMediaUrlCompleted(e As GetMediaCompFromMediaUrlCompletedEventArgs)
            RaiseEvent GetMediaCompFromMediaUrlCompleted(Me, e)
        End Sub
#End Region
#End Region

#Region "GetHomePageImagesAsync"
        ''' <summary>
        ''' Raised exactly once per GetHomePageImagesAsync call that does not rethrow. On a cache
        ''' hit it fires synchronously inside that call.
        ''' </summary>
        Public Event GetHomePageImagesCompleted As EVROVAN.Services.Interfaces.IPartnerService.GetHomePageImagesCompletedEventHandler Implements EVROVAN.Services.Interfaces.IPartnerService.GetHomePageImagesCompleted

        ''' <summary>
        ''' Requests home-page images for languageId. Handlers must be attached before calling this,
        ''' because a cache hit raises the event before the method returns.
        ''' </summary>
        Public Sub GetHomePageImagesAsync(languageId As Integer, userState As Object) Implements EVROVAN.Services.Interfaces.IPartnerService.GetHomePageImagesAsync
            Try
                ' The cache key is "GetHomePageImages" plus the language-specific URL, with
                ' Nothing as the session part. The callback rebuilds the URL from the same
                ' languageId, so the stored entry matches this lookup; for example, languageId 2
                ' stores and reads under GetHomePageImagesUrl(2).
                Dim images = GetResultFromCache(Of Collections.Generic.IEnumerable(Of Entities.HomeImage))("GetHomePageImages", RequestUrlHelper.GetHomePageImagesUrl(languageId), Nothing)
                If images Is Nothing Then
                    ' The tuple carries languageId forward so the callback can rebuild the cache
                    ' key and fill LanguageId in the event args.
                    _Requester.GetResponseAsync(RequestUrlHelper.GetHomePageImagesUrl(languageId), AddressOf GetHomePageImagesAsyncCallback, New Tuple(Of Integer, Object)(languageId, userState), "GET", Nothing)
                Else
                    ' A cache hit returns the stored collection itself without a network call,
                    ' with Error Nothing and Result True.
                    OnGetHomePageImagesCompleted(New GetHomePageImagesCompletedEventArgs() _
                                               With {.Error = Nothing,
                                                     .Result = True,
                                                     .Images = images,
                                                     .UserState = userState,
                                                     .LanguageId = languageId})
                End If
            Catch ex As Exception
                ' Only a WebException thrown while starting the request is turned into a failed
                ' event. The bare Throw below rethrows any other exception to the caller
                ' unchanged.
                If TypeOf ex Is Net.WebException Then
                    Dim wx = DirectCast(ex, Net.WebException)
                    OnGetHomePageImagesCompleted(New GetHomePageImagesCompletedEventArgs() _
                                                 With {.Error = CreateErrorFromWebException(wx),
                                                       .Result = False,
                                                       .Images = Nothing,
                                                       .UserState = userState,
                                                       .LanguageId = languageId})
                Else
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Completes a home-image request. responseString is parsed as a JSON array, and each
        ''' element is mapped to a HomeImage.
        ''' </summary>
        Private Sub GetHomePageImagesAsyncCallback(responseString As String, ex As Exception, stateObject As Object)
            Dim state = DirectCast(stateObject, Tuple(Of Integer, Object))
            If ex Is Nothing Then
                ' A parse result of Nothing is reported as a failure with the default message. An
                ' empty array still takes the success path and caches an empty collection.
                Dim images = _JsonParser.ParseIntoArrayObjects(responseString)
                If images IsNot Nothing Then
                    ' The AutoMapper configuration must hold a JsonObject-to-HomeImage mapping, or
                    ' this Map call throws inside the callback.
                    Dim imageEntities = AutoMapper.Mapper.Map(Of Collections.Generic.IEnumerable(Of Json.JsonObject), Collections.Generic.IEnumerable(Of Entities.HomeImage))(images)
                    ' Caching happens before the event is raised, so a handler that issues the
                    ' same request again is served from the cache.
                    SetResultInCache("GetHomePageImages", RequestUrlHelper.GetHomePageImagesUrl(state.Item1), imageEntities)

                    OnGetHomePageImagesCompleted(New GetHomePageImagesCompletedEventArgs() _
                                               With {.Error = Nothing,
                                                     .UserState = state.Item2,
                                                     .Result = True,
                                                     .Images = imageEntities,
                                                     .LanguageId = state.Item1})
                Else
                    OnGetHomePageImagesCompleted(New GetHomePageImagesCompletedEventArgs() _
                                               With {.Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()},
                                                     .UserState = state.Item2,
                                                     .Result = False,
                                                     .LanguageId = state.Item1,
                                                     .Images = Nothing})
                End If
            ElseIf TypeOf ex Is Net.WebException Then
                Dim wx = DirectCast(ex, Net.WebException)
                OnGetHomePageImagesCompleted(New GetHomePageImagesCompletedEventArgs() _
                                             With {.Error = CreateErrorFromWebException(wx),
                                                   .UserState = state.Item2,
                                                   .Result = False,
                                                   .Images = Nothing,
                                                   .LanguageId = state.Item1})
            Else
                ' Exceptions that are neither null nor WebException propagate out of the callback,
                ' and the caller never receives a Completed event for that request.
                Throw ex
            End If
        End Sub

        Protected Sub OnGetHomePageImagesCompleted(e As GetHomePageImagesCompletedEventArgs)
            RaiseEvent GetHomePageImagesCompleted(Me, e)
        End Sub
#End Region

#Region "LoginUserAsync"
        ''' <summary>
        ''' Raised for each login attempt that does not rethrow. Because login results are never
        ''' cached, this always follows a network round trip.
        ''' </summary>
        Public Event LoginUserCompleted As EVROVAN.Services.Interfaces.IPartnerService.LoginUserCompletedEventHandler Implements EVROVAN.Services.Interfaces.IPartnerService.LoginUserCompleted

        ''' <summary>
        ''' Posts the credentials built by RequestPostHelper. Only the username is kept in the state
        ''' tuple, so the password is not echoed back in the event args.
        ''' </summary>
        Public Sub LoginUserAsync(username As String, password As String, userState As Object) Implements EVROVAN.Services.Interfaces.IPartnerService.LoginUserAsync
            Try
                ' A WebException thrown while starting the POST is reported through
                ' LoginUserCompleted, not thrown.
                _Requester.GetResponseAsync(RequestUrlHelper.GetLoginUserUrl, AddressOf LoginUserAsyncCallback, New Tuple(Of String, Object)(username, userState), "POST", RequestPostHelper.GetLoginUserPost(username, password))
            Catch ex As Exception
                If TypeOf ex Is Net.WebException Then
                    Dim wx = DirectCast(ex, Net.WebException)
                    OnLoginUserCompleted(New LoginUserCompletedEventArgs() _
                                         With {.Error = CreateErrorFromWebException(wx),
                                               .SessionId = Nothing,
                                               .Result = False,
                                               .UserState = userState,
                                               .Username = username})
                Else
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Completes a login by reading a single JSON object and taking its session_token value as
        ''' the session id.
        ''' </summary>
        Private Sub LoginUserAsyncCallback(responseString As String, ex As Exception, stateObject As Object)
            Dim state = DirectCast(stateObject, Tuple(Of String, Object))
            If ex Is Nothing Then
                Dim singleObject = _JsonParser.ParseIntoSingleObject(responseString)
                ' The session_token key must be present. A response without it, or one that does
                ' not parse, gets the default error message.
                If singleObject IsNot Nothing AndAlso singleObject.ContainsKey("session_token") Then
                    ' If the key is present, GetValue returns its value, falling back to Nothing
                    ' as the default.
                    Dim sessionId = singleObject.GetValue(Of String)("session_token", Nothing)

                    ' Error stays Nothing here even when Result is False. For example, a token of
                    ' "" yields Result False with no Error, so callers must test Result as well as
                    ' Error.
                    OnLoginUserCompleted(New LoginUserCompletedEventArgs() _
                                        With {.Error = Nothing,
                                              .UserState = state.Item2,
                                              .Result = Not String.IsNullOrEmpty(sessionId),
                                              .SessionId = sessionId,
                                              .Username = state.Item1})
                Else
                    ' A missing token or an unparseable body is reported with the default message,
                    ' and SessionId stays Nothing.
                    OnLoginUserCompleted(New LoginUserCompletedEventArgs() _
                                        With {.Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()},
                                              .UserState = state.Item2,
                                              .Result = False,
                                              .SessionId = Nothing,
                                              .Username = state.Item1})
                End If
            ElseIf TypeOf ex Is Net.WebException Then
                Dim wx = DirectCast(ex, Net.WebException)
                OnLoginUserCompleted(New LoginUserCompletedEventArgs() _
                                     With {.Error = CreateErrorFromWebException(wx),
                                           .UserState = state.Item2,
                                           .Result = False,
                                           .SessionId = Nothing,
                                           .Username = state.Item1})
            Else
                Throw ex
            End If
        End Sub

        ''' <summary>
        ''' Single raise point for LoginUserCompleted, shared by the start method and the callback.
        ''' </summary>
        Protected Sub OnLoginUserCompleted(e As LoginUserCompletedEventArgs)
            RaiseEvent LoginUserCompleted(Me, e)
        End Sub
#End Region

#Region "GetUserDataAsync"
        ''' <summary>
        ''' Raised once per user-data request. It fires synchronously inside GetUserDataAsync on a
        ''' cache hit.
        ''' </summary>
        Public Event GetUserDataCompleted As EVROVAN.Services.Interfaces.IPartnerService.GetUserDataCompletedEventHandler Implements EVROVAN.Services.Interfaces.IPartnerService.GetUserDataCompleted

        ''' <summary>
        ''' Fetches the profile for sessionId. The session id is passed to _Requester alongside the
        ''' URL, and it is also part of the cache key.
        ''' </summary>
        Public Sub GetUserDataAsync(sessionId As String, userState As Object) Implements EVROVAN.Services.Interfaces.IPartnerService.GetUserDataAsync
            Try
                ' The cache key combines "GetUserData", the user-data URL and sessionId, so each
                ' session has its own entry.
                Dim userData = GetResultFromCache(Of Entities.UserData)("GetUserData", RequestUrlHelper.GetUserDataUrl, sessionId)
                If userData Is Nothing Then
                    ' The tuple keeps sessionId so the callback can store the result under the
                    ' same key and echo SessionId back.
                    _Requester.GetResponseAsync(RequestUrlHelper.GetUserDataUrl, sessionId, AddressOf GetUserDataAsyncCallback, New Tuple(Of String, Object)(sessionId, userState), "GET", Nothing)
                Else
                    OnGetUserDataCompleted(New GetUserDataCompletedEventArgs() _
                                           With {.Error = Nothing,
                                                 .Result = True,
                                                 .SessionId = sessionId,
                                                 .UserState = userState,
                                                 .UserData = userData})
                End If
            Catch ex As Exception
                If TypeOf ex Is Net.WebException Then
                    Dim wx = DirectCast(ex, Net.WebException)
                    OnGetUserDataCompleted(New GetUserDataCompletedEventArgs() _
                                           With {.Error = CreateErrorFromWebException(wx),
                                                 .Result = False,
                                                 .SessionId = sessionId,
                                                 .UserState = userState,
                                                 .UserData = Nothing})
                Else
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Completes a user-data request by parsing a single JSON object and mapping it to
        ''' UserData.
        ''' </summary>
        Private Sub GetUserDataAsyncCallback(responseString As String, ex As Exception, stateObject As Object)
            Dim state = DirectCast(stateObject, Tuple(Of String, Object))
            If ex Is Nothing Then
                Dim singleObject = _JsonParser.ParseIntoSingleObject(responseString)
                If singleObject IsNot Nothing Then
                    ' Depends on a configured JsonObject-to-UserData mapping. A mapping failure
                    ' throws out of this callback.
                    Dim userDataEntity = AutoMapper.Mapper.Map(Of Json.JsonObject, Entities.UserData)(singleObject)
                    ' Stores the result under the same three-part key that GetUserDataAsync reads,
                    ' keyed by the session id from the state tuple.
                    SetResultInCache("GetUserData", RequestUrlHelper.GetUserDataUrl, state.Item1, userDataEntity)

                    OnGetUserDataCompleted(New GetUserDataCompletedEventArgs() _
                                           With {.Error = Nothing,
                                                 .UserState = state.Item2,
                                                 .Result = True,
                                                 .UserData = userDataEntity,
                                                 .SessionId = state.Item1})
                Else
                    ' Unparseable bodies get the default error message and are not cached.
                    OnGetUserDataCompleted(New GetUserDataCompletedEventArgs() _
                                        With {.Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()},
                                              .UserState = state.Item2,
                                              .Result = False,
                                              .UserData = Nothing,
                                              .SessionId = state.Item1})
                End If
            ElseIf TypeOf ex Is Net.WebException Then
                Dim wx = DirectCast(ex, Net.WebException)
                OnGetUserDataCompleted(New GetUserDataCompletedEventArgs() _
                                     With {.Error = CreateErrorFromWebException(wx),
                                           .UserState = state.Item2,
                                           .Result = False,
                                           .UserData = Nothing,
                                           .SessionId = state.Item1})
            Else
                Throw ex
            End If
        End Sub

        Protected Sub OnGetUserDataCompleted(e As GetUserDataCompletedEventArgs)
            RaiseEvent GetUserDataCompleted(Me, e)
        End Sub
#End Region

#Region "GetUserStatsAsync"

        ''' <summary>
        ''' Requests statistics for sessionId, following the same cache-then-request pattern as
        ''' GetUserDataAsync.
        ''' </summary>
        Public Sub GetUserStatsAsync(sessionId As String, userState As Object) Implements EVROVAN.Services.Interfaces.IPartnerService.GetUserStatsAsync
            Try
                ' The lookup key is "GetUserStats" with the user-data URL and sessionId. The
                ' method name keeps this entry apart from the user-data entry, even though both
                ' use the same URL.
                Dim userStats = GetResultFromCache(Of Entities.UserStats)("GetUserStats", RequestUrlHelper.GetUserDataUrl, sessionId)
                If userStats Is Nothing Then
                    ' The network request itself goes to the stats URL. Only the cache key uses
                    ' the user-data URL.
                    _Requester.GetResponseAsync(RequestUrlHelper.GetUserStatsUrl, sessionId, AddressOf GetUserStatsAsyncCallback, New Tuple(Of String, Object)(sessionId, userState), "GET", Nothing)
                Else
                    OnGetUserStatsCompleted(New GetUserStatsCompletedEventArgs() _
                                            With {.Error = Nothing,
                                                  .Result = True,
                                                  .SessionId = sessionId,
                                                  .UserState = userState,
                                                  .UserStats = userStats})
                End If
            Catch ex As Exception
                If TypeOf ex Is Net.WebException Then
                    Dim wx = DirectCast(ex, Net.WebException)
                    OnGetUserStatsCompleted(New GetUserStatsCompletedEventArgs() _
                                                       With {.Error = CreateErrorFromWebException(wx),
                                                             .Result = False,
                                                             .SessionId = sessionId,
                                                             .UserState = userState,
                                                             .UserStats = Nothing})
                Else
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Completes a stats request by parsing a single JSON object and mapping it to UserStats.
        ''' </summary>
        Private Sub GetUserStatsAsyncCallback(responseString As String, ex As Exception, stateObject As Object)
            Dim state = DirectCast(stateObject, Tuple(Of String, Object))
            If ex Is Nothing Then
                Dim singleObject = _JsonParser.ParseIntoSingleObject(responseString)
                If singleObject IsNot Nothing Then
                    Dim userStatsEntity = AutoMapper.Mapper.Map(Of Json.JsonObject, Entities.UserStats)(singleObject)
                    ' Stores the entry under exactly the key GetUserStatsAsync reads
                    ' ("GetUserStats", user-data URL, session id), so the next call for the same
                    ' session is a cache hit.
                    SetResultInCache("GetUserStats", RequestUrlHelper.GetUserDataUrl, state.Item1, userStatsEntity)
                    OnGetUserStatsCompleted(New GetUserStatsCompletedEventArgs() _
                                            With {.Error = Nothing,
                                                  .UserState = state.Item2,
                                                  .Result = True,
                                                  .UserStats = userStatsEntity,
                                                  .SessionId = state.Item1})
                Else
                    ' A body that does not parse yields Result False, the default message and no
                    ' cache entry.
                    OnGetUserStatsCompleted(New GetUserStatsCompletedEventArgs() _
                                        With {.Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()},
                                              .UserState = state.Item2,
                                              .Result = False,
                                              .UserStats = Nothing,
                                              .SessionId = state.Item1})
                End If
            ElseIf TypeOf ex Is Net.WebException Then
                Dim wx = DirectCast(ex, Net.WebException)
                OnGetUserStatsCompleted(New GetUserStatsCompletedEventArgs() _
                                     With {.Error = CreateErrorFromWebException(wx),
                                           .UserState = state.Item2,
                                           .Result = False,
                                           .UserStats = Nothing,
                                           .SessionId = state.Item1})
            Else
                Throw ex
            End If
        End Sub

        ''' <summary>
        ''' Raise point for the stats completion event, used by both the start method and the
        ''' callback.
        ''' </summary>
        Protected Sub OnGetUserStatsCompleted(e As GetUserStatsCompletedEventArgs)
            RaiseEvent GetUserStatsCompleted(Me, e)
        End Sub
#End Region
    End Class
End Namespace
