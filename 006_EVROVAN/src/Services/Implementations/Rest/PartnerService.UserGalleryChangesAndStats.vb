' Adds asynchronous gallery-editing and statistics calls to PartnerService: adding, removing and
' reordering a media item in a user gallery, and fetching advanced user statistics. Each public
' method asks a URL helper and, for POSTs, a body helper to build the request, then passes it to
' _Requester.GetResponseAsync along with a callback and a tuple that carries the call's arguments.
' The callback unpacks that tuple, builds the matching event args and raises the Completed event
' through its OnXxxCompleted method. A WebException, whether it is thrown while the request starts
' or handed to the callback, becomes an Error with Result False; any other exception is rethrown.
' Statistics results are looked up in a cache before the request is sent and stored there after a
' successful response.
Imports EVROVAN.Entities
Imports EVROVAN.Json
Imports EVROVAN.Utilities
Imports AutoMapper
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.Services.EventArgs

Namespace Services.Implementations.Rest
Partial Public Class PartnerService
    Inherits BaseService
    Implements IPartnerService

#Region "IPartnerService"

#Region "AddToUserGallery"

    ''' <summary>
    ''' Raised with the outcome of AddToUserGalleryAsync, for success and for WebException failures
    ''' alike; other exceptions propagate and raise no event.
    ''' </summary>
    Public Event AddToUserGalleryCompleted As IPartnerService.AddToUserGalleryCompletedEventHandler Implements IPartnerService.AddToUserGalleryCompleted
    ''' <summary>
    ''' The tuple holds sessionId, mediaId, galleryId and userState in that order, and the callback
    ''' reads them back by position as Item1 to Item4, so the two must be changed together.
    ''' </summary>
    Public Sub AddToUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object) Implements IPartnerService.AddToUserGalleryAsync
        Try
            _Requester.GetResponseAsync(RequestUrlHelper.AddToUserGalleryUrl(), sessionId, AddressOf AddToUserGalleryAsyncCallback, New Tuple(Of String, Integer, String, Object)(sessionId, mediaId, galleryId, userState), "POST", RequestPostHelper.AddToUserGalleryPost(mediaId, galleryId))
        Catch ex As Exception
            ' A WebException raised while the request is being started is reported through the
            ' same Completed event that a failed response would use, so callers handle failures in
            ' one place.
            Dim wex = TryCast(ex, System.Net.WebException)
            If wex IsNot Nothing Then
                OnAddToUserGalleryCompleted(New AddToUserGalleryCompletedEventArgs() With {.Error = CreateErrorFromWebException(wex), .SessionId = sessionId, .Result = False, .UserState = userState, .GalleryId = galleryId, .MediaId = mediaId})
            Else
                ' Rethrowing with a bare Throw keeps the original stack trace for exceptions that
                ' are not web failures.
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Called by _Requester with either the response text or the exception that ended the request;
    ''' exactly one of them is used, depending on whether ex is Nothing.
    ''' </summary>
    Private Sub AddToUserGalleryAsyncCallback(ByVal responseString As String, ByVal ex As Exception, ByVal stateObject As Object)
        ' The cast must match the tuple type built in AddToUserGalleryAsync exactly, or it throws
        ' InvalidCastException before any event is raised.
        Dim state As Tuple(Of String, Integer, String, Object) = CType(stateObject, Tuple(Of String, Integer, String, Object))
        If ex Is Nothing Then
            Dim json = _JsonParser.ParseIntoSingleObject(responseString)
            Dim e As AddToUserGalleryCompletedEventArgs
            ' Result is True only when the "addtousergallery" value equals "success" ignoring
            ' case. For example, "SUCCESS" gives True, while "failed" gives False with Error still
            ' Nothing, which is how callers tell a refusal apart from a malformed reply.
            If json.ContainsKey("addtousergallery") Then
                e = New AddToUserGalleryCompletedEventArgs() With {
                    .Error = Nothing,
                    .SessionId = state.Item1,
                    .UserState = state.Item4,
                    .Result = (String.Compare(json.GetValue(Of String)("addtousergallery", Nothing), "success", StringComparison.InvariantCultureIgnoreCase) = 0),
                    .GalleryId = state.Item3,
                    .MediaId = state.Item2
                }
            Else
                ' A reply without the expected key counts as a failure, with an empty Code and the
                ' default message from GetDefaultMessage.
                e = New AddToUserGalleryCompletedEventArgs() With {
                    .Error = New [Error]() With {
                            .Code = "",
                            .Message = TelrolinErrorMessages.GetDefaultMessage()
                        },
                    .SessionId = state.Item1,
                    .UserState = state.Item4,
                    .Result = False,
                    .GalleryId = state.Item3,
                    .MediaId = state.Item2
                }
            End If

            OnAddToUserGalleryCompleted(e)
        ElseIf TypeOf (ex) Is System.Net.WebException Then
            ' A WebException handed to the callback is converted in the same way as one thrown at
            ' start-up, carrying the original arguments back from the tuple.
            Dim wex = CType(ex, System.Net.WebException)
            OnAddToUserGalleryCompleted(New AddToUserGalleryCompletedEventArgs() With {.Error = CreateErrorFromWebException(wex), .SessionId = state.Item1, .UserState = state.Item4, .Result = False, .GalleryId = state.Item3, .MediaId = state.Item2})
        Else
            ' This exception is thrown inside the callback, so it reaches whatever invoked the
            ' callback and not necessarily the code that called AddToUserGalleryAsync.
            Throw ex
        End If
    End Sub

    ''' <summary>
    ''' Protected so derived classes can raise the event too; when no handler is attached,
    ''' RaiseEvent does nothing.
    ''' </summary>
    Protected Sub OnAddToUserGalleryCompleted(ByVal e As AddToUserGalleryCompletedEventArgs)
        RaiseEvent AddToUserGalleryCompleted(Me, e)
    End Sub

#End Region

#Region "RemoveFromUserGallery"

    ''' <summary>
    ''' Raised with the outcome of RemoveFromUserGalleryAsync, with the same success and failure
    ''' rules as AddToUserGalleryCompleted.
    ''' </summary>
    Public Event RemoveFromUserGalleryCompleted As IPartnerService.RemoveFromUserGalleryCompletedEventHandler Implements IPartnerService.RemoveFromUserGalleryCompleted
    ''' <summary>
    ''' Follows the same tuple layout as the add call, so the callback can read Item1 to Item4 in
    ''' the same positions.
    ''' </summary>
    Public Sub RemoveFromUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object) Implements IPartnerService.RemoveFromUserGalleryAsync
        Try
            _Requester.GetResponseAsync(RequestUrlHelper.RemoveFromUserGalleryUrl(), sessionId, AddressOf RemoveFromUserGalleryAsyncCallback, New Tuple(Of String, Integer, String, Object)(sessionId, mediaId, galleryId, userState), "POST", RequestPostHelper.RemoveFromUserGalleryPost(mediaId, galleryId))
        Catch ex As Exception
            Dim wex = TryCast(ex, System.Net.WebException)
            If wex IsNot Nothing Then
                OnRemoveFromUserGalleryCompleted(New RemoveFromUserGalleryCompletedEventArgs() With {.Error = CreateErrorFromWebException(wex), .SessionId = sessionId, .Result = False, .UserState = userState, .GalleryId = galleryId, .MediaId = mediaId})
            Else
                Throw
            End If
        End Try
    End Sub

    Private Sub RemoveFromUserGalleryAsyncCallback(ByVal responseString As String, ByVal ex As Exception, ByVal stateObject As Object)
        Dim state As Tuple(Of String, Integer, String, Object) = CType(stateObject, Tuple(Of String, Integer, String, Object))
        If ex Is Nothing Then
            Dim json = _JsonParser.ParseIntoSingleObject(responseString)
            Dim e As RemoveFromUserGalleryCompletedEventArgs
            ' Success depends on the "removefromusergallery" key; a value other than "success"
            ' (ignoring case) gives Result False with no Error.
            If json.ContainsKey("removefromusergallery") Then
                e = New RemoveFromUserGalleryCompletedEventArgs() With {
                    .Error = Nothing,
                    .SessionId = state.Item1,
                    .UserState = state.Item4,
                    .Result = (String.Compare(json.GetValue(Of String)("removefromusergallery", Nothing), "success", StringComparison.InvariantCultureIgnoreCase) = 0),
                    .GalleryId = state.Item3,
                    .MediaId = state.Item2
                }
            Else
                ' A missing key is treated as a failure with the default message and an empty
                ' Code.
                e = New RemoveFromUserGalleryCompletedEventArgs() With {
                    .Error = New [Error]() With {
                            .Code = "",
                            .Message = TelrolinErrorMessages.GetDefaultMessage()
                        },
                    .SessionId = state.Item1,
                    .UserState = state.Item4,
                    .Result = False,
                    .GalleryId = state.Item3,
                    .MediaId = state.Item2
                }
            End If

            OnRemoveFromUserGalleryCompleted(e)
        ElseIf TypeOf (ex) Is System.Net.WebException Then
            Dim wex = CType(ex, System.Net.WebException)
            OnRemoveFromUserGalleryCompleted(New RemoveFromUserGalleryCompletedEventArgs() With {.Error = CreateErrorFromWebException(wex), .SessionId = state.Item1, .UserState = state.Item4, .Result = False, .GalleryId = state.Item3, .MediaId = state.Item2})
        Else
            ' Exceptions other than WebException escape from the callback instead of being turned
            ' into an event.
            Throw ex
        End If
    End Sub

    Protected Sub OnRemoveFromUserGalleryCompleted(ByVal e As RemoveFromUserGalleryCompletedEventArgs)
        RaiseEvent RemoveFromUserGalleryCompleted(Me, e)
    End Sub

#End Region

#Region "GetUserAdvancedStats"

    ''' <summary>
    ''' Raised with the stats result, whether it was served from the cache or fetched from the
    ''' server.
    ''' </summary>
    Public Event GetUserAdvancedStatsCompleted As IPartnerService.GetUserAdvancedStatsCompletedEventHandler Implements IPartnerService.GetUserAdvancedStatsCompleted

    ''' <summary>
    ''' This overload selects a named period and passes empty nullable dates, so the URL is built
    ''' from the period alone.
    ''' </summary>
    Public Sub GetUserAdvancedStatsAsync(ByVal sessionId As String, ByVal type As UserStatsType, ByVal range As UserStatsTimeRange, ByVal period As UserStatsDatePeriod, ByVal userState As Object) Implements IPartnerService.GetUserAdvancedStatsAsync
        GetUserAdvancedStatsAsync(sessionId, type, range, period, New DateTime?(), New DateTime?(), userState)
    End Sub

    ''' <summary>
    ''' This overload selects an explicit date range and passes an empty period, the reverse of the
    ''' other overload.
    ''' </summary>
    Public Sub GetUserAdvancedStatsAsync(ByVal sessionId As String, ByVal type As UserStatsType, ByVal range As UserStatsTimeRange, ByVal startDate As DateTime, ByVal endDate As DateTime, ByVal userState As Object) Implements IPartnerService.GetUserAdvancedStatsAsync
        GetUserAdvancedStatsAsync(sessionId, type, range, New UserStatsDatePeriod?(), startDate, endDate, userState)
    End Sub

    ''' <summary>
    ''' Both public overloads end up here, with either the period or the two dates set. The cache
    ''' entry is keyed by the "GetUserAdvancedStats" label, the full request URL and sessionId, so a
    ''' different type, range, period, date or session is cached separately.
    ''' </summary>
    Private Sub GetUserAdvancedStatsAsync(ByVal sessionId As String, ByVal type As UserStatsType, ByVal range As UserStatsTimeRange, ByVal period As UserStatsDatePeriod?, ByVal startDate As DateTime?, ByVal endDate As DateTime?, ByVal userState As Object)
        Try
            ' The URL is built here and again below with the same arguments, so the cache lookup
            ' and the request refer to the same address.
            Dim userStats = GetResultFromCache(Of UserAdvancedStats)("GetUserAdvancedStats", RequestUrlHelper.GetUserAdvancedStatsUrl(type, range, period, startDate, endDate), sessionId)
            If userStats Is Nothing Then

                ' A GET with no body. The seven-item tuple keeps every argument, because the
                ' callback needs them to rebuild the cache key and fill the event args.
                _Requester.GetResponseAsync(RequestUrlHelper.GetUserAdvancedStatsUrl(type, range, period, startDate, endDate), sessionId, AddressOf GetUserAdvancedStatsAsyncCallback, New Tuple(Of String, UserStatsType, UserStatsTimeRange, UserStatsDatePeriod?, DateTime?, DateTime?, Object)(sessionId, type, range, period, startDate, endDate, userState), "GET", Nothing)
            Else
                ' On a cache hit, the event is raised before this method returns and no request is
                ' sent.
                OnGetUserAdvancedStatsCompleted(New GetUserAdvancedStatsCompletedEventArgs() With {
                                                .Error = Nothing,
                                                .Result = True,
                                                .UserState = userState,
                                                .EndDate = endDate,
                                                .Period = period,
                                                .Range = range,
                                                .SessionId = sessionId,
                                                .StartDate = startDate,
                                                .Type = type,
                                                .UserStats = userStats
                                            })
            End If
        Catch ex As Exception
            ' The try also covers the cache lookup and URL building. Only a WebException becomes
            ' an event with UserStats set to Nothing.
            Dim wex = TryCast(ex, System.Net.WebException)
            If wex IsNot Nothing Then
                OnGetUserAdvancedStatsCompleted(New GetUserAdvancedStatsCompletedEventArgs() With {
                                                .Error = CreateErrorFromWebException(wex),
                                                .Result = False,
                                                .UserState = userState,
                                                .EndDate = endDate,
                                                .Period = period,
                                                .Range = range,
                                                .SessionId = sessionId,
                                                .StartDate = startDate,
                                                .Type = type,
                                                .UserStats = Nothing
                                            })
            Else
                Throw
            End If
        End Try
    End Sub

    Private Sub GetUserAdvancedStatsAsyncCallback(ByVal responseString As String, ByVal ex As Exception, ByVal stateObject As Object)
        ' The cast must match the seven-item tuple type built in GetUserAdvancedStatsAsync,
        ' including the nullable period and dates.
        Dim state As Tuple(Of String, UserStatsType, UserStatsTimeRange, UserStatsDatePeriod?, DateTime?, DateTime?, Object) = CType(stateObject, Tuple(Of String, UserStatsType, UserStatsTimeRange, UserStatsDatePeriod?, DateTime?, DateTime?, Object))
        If ex Is Nothing Then
            Dim json = _JsonParser.ParseIntoSingleObject(responseString)
            ' AutoMapper maps a tuple of the parsed JSON plus type and range into
            ' UserAdvancedStats, so a mapping for this exact tuple type has to be configured for
            ' Map to succeed.
            Dim map = Mapper.Map(Of Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange), UserAdvancedStats)(New Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange)(json, state.Item2, state.Item3))

            ' The key is rebuilt from Item2 to Item6 in the same order as the lookup, so a later
            ' identical call finds this result. Whatever the mapping returns is stored, with no
            ' check of its content.
            SetResultInCache(Of UserAdvancedStats)("GetUserAdvancedStats", RequestUrlHelper.GetUserAdvancedStatsUrl(state.Item2, state.Item3, state.Item4, state.Item5, state.Item6), state.Item1, map)

            Dim e = New GetUserAdvancedStatsCompletedEventArgs() With {
                .Error = Nothing,
                .Result = True,
                .UserState = state.Item7,
                .EndDate = state.Item6,
                .Period = state.Item4,
                .Range = state.Item3,
                .SessionId = state.Item1,
                .StartDate = state.Item5,
                .Type = state.Item2,
                .UserStats = map
            }
            OnGetUserAdvancedStatsCompleted(e)
        ElseIf TypeOf (ex) Is System.Net.WebException Then
            Dim wex = CType(ex, System.Net.WebException)
            ' A failed request stores nothing in the cache, so the next identical call will try
            ' the server again.
            OnGetUserAdvancedStatsCompleted(New GetUserAdvancedStatsCompletedEventArgs() With {
                                            .Error = CreateErrorFromWebException(wex),
                                            .Result = False,
                                            .UserState = state.Item7,
                                            .EndDate = state.Item6,
                                            .Period = state.Item4,
                                            .Range = state.Item3,
                                            .SessionId = state.Item1,
                                            .StartDate = state.Item5,
                                            .Type = state.Item2,
                                            .UserStats = Nothing
                                        })
        Else
            ' Exceptions other than WebException, including parse or mapping failures raised
            ' above, propagate from the callback and no event is raised.
            Throw ex
        End If
    End Sub

    Protected Sub OnGetUserAdvancedStatsCompleted(ByVal e As GetUserAdvancedStatsCompletedEventArgs)
        RaiseEvent GetUserAdvancedStatsCompleted(Me, e)
    End Sub

#End Region

#Region "MoveUpMediaInUserGallery"

    ''' <summary>
    ''' Raised with the outcome of MoveUpMediaInUserGalleryAsync.
    ''' </summary>
    Public Event MoveUpMediaInUserGalleryCompleted As IPartnerService.MoveUpMediaInUserGalleryCompletedEventHandler Implements IPartnerService.MoveUpMediaInUserGalleryCompleted
    ''' <summary>
    ''' Uses the same four-item tuple layout as the add and remove calls.
    ''' </summary>
    Public Sub MoveUpMediaInUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object) Implements IPartnerService.MoveUpMediaInUserGalleryAsync
        Try
            _Requester.GetResponseAsync(RequestUrlHelper.MoveUpMediaInUserGalleryUrl(), sessionId, AddressOf MoveUpMediaInUserGalleryAsyncCallback, New Tuple(Of String, Integer, String, Object)(sessionId, mediaId, galleryId, userState), "POST", RequestPostHelper.MoveUpMediaInUserGalleryPost(mediaId, galleryId))
        Catch ex As Exception
            Dim wex = TryCast(ex, System.Net.WebException)
            If wex IsNot Nothing Then
                OnMoveUpMediaInUserGalleryCompleted(New MoveUpMediaInUserGalleryCompletedEventArgs() With {.Error = CreateErrorFromWebException(wex), .SessionId = sessionId, .Result = False, .UserState = userState, .GalleryId = galleryId, .MediaId = mediaId})
            Else
                Throw
            End If
        End Try
    End Sub

    Private Sub MoveUpMediaInUserGalleryAsyncCallback(ByVal responseString As String, ByVal ex As Exception, ByVal stateObject As Object)
        Dim state As Tuple(Of String, Integer, String, Object) = CType(stateObject, Tuple(Of String, Integer, String, Object))
        ' Unlike add and remove, the response body is not parsed here: any reply that arrives
        ' without an exception is reported as Result True.
        If ex Is Nothing Then

            Dim e = New MoveUpMediaInUserGalleryCompletedEventArgs() With {
                .Error = Nothing,
                .SessionId = state.Item1,
                .UserState = state.Item4,
                .Result = True,
                .GalleryId = state.Item3,
                .MediaId = state.Item2
            }

            OnMoveUpMediaInUserGalleryCompleted(e)
        ElseIf TypeOf (ex) Is System.Net.WebException Then
            Dim wex = CType(ex, System.Net.WebException)
            ' Web failures carry the error built from the WebException and Result False, as in the
            ' other operations.
            OnMoveUpMediaInUserGalleryCompleted(New MoveUpMediaInUserGalleryCompletedEventArgs() With {.Error = CreateErrorFromWebException(wex), .SessionId = state.Item1, .UserState = state.Item4, .Result = False, .GalleryId = state.Item3, .MediaId = state.Item2})
        Else
            ' Exceptions other than WebException propagate from the callback.
            Throw ex
        End If
    End Sub

    Protected Sub OnMoveUpMediaInUserGalleryCompleted(ByVal e As MoveUpMediaInUserGalleryCompletedEventArgs)
        RaiseEvent MoveUpMediaInUserGalleryCompleted(Me, e)
    End Sub

#End Region

#Region "MoveDownMediaInUserGallery"

    ''' <summary>
    ''' Follows the same request pattern as the move-up call. It sends a POST built by the move-down
    ''' helpers and hands the four-item tuple to MoveDownMediaInUserGalleryAsyncCallback.
    ''' </summary>
    Public Sub MoveDownMediaInUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object) Implements IPartnerService.MoveDownMediaInUserGalleryAsync
        Try
            _Requester.GetResponseAsync(RequestUrlHelper.MoveDownMediaInUserGalleryUrl(), sessionId, AddressOf MoveDownMediaInUserGalleryAsyncCallback, New Tuple(Of String, Integer, String, Object)(sessionId, mediaId, galleryId, userState), "POST", RequestPostHelper.MoveDownMediaInUserGalleryPost(mediaId, galleryId))
        Catch ex As Exception
            ' A WebException raised while the request starts is reported through
            ' OnMoveDownMediaInUserGalleryCompleted with Result False, and any other exception is
            ' rethrown.
            Dim wex = TryCast(ex, System.Net.WebException)
            If wex IsNot Nothing Then
                OnMoveDownMediaInUserGalleryCompleted(New MoveDownMediaInUserGalleryCompletedEventArgs() With {.Error = CreateErrorFromWebException(wex), .SessionId = sessionId, .Result = False, .UserState = userState, .GalleryId = galleryId, .MediaId = mediaId})
            Else
                Throw
            End If
        End Try
    End Sub

#End Region


#End Region

End Class
End Namespace
