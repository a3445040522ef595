' Queries a user's advanced statistics and moves a media item up or down within a user gallery,
' all over an XML-RPC user proxy, in blocking and Begin/callback forms. Before every request the
' session id is added to the proxy's cookie container as a PHPSESSID cookie, and it is also sent
' as an argument together with Authentication. The stats query looks in a result cache first and,
' on a hit, raises its completed event at once; on a miss it starts a request whose callback maps
' the returned struct, stores it in the cache and raises the same event. Request parameters reach
' each callback inside a Tuple passed as async state, so every completed event can echo them back
' beside the result or an Error. The blocking moves return True or turn failures into exceptions.
Imports System.Diagnostics.Contracts
Imports AutoMapper
Imports CookComputing.XmlRpc
Imports EVROVAN.Entities
Imports EVROVAN.Exceptions
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.XmlRpc.Interfaces

Namespace Services.Implementations.XmlRpc
Partial Public Class PartnerService
    Inherits BaseService
    Implements IPartnerService

#Region "Events"

    ''' <summary>
    ''' Both stats overloads report only through this event: on a cache hit, on a fault while
    ''' starting the request, and from the callback. Handlers tell calls apart by UserState and the
    ''' echoed type, range, period and dates.
    ''' </summary>
    Public Event GetUserAdvancedStatsCompleted As IPartnerService.GetUserAdvancedStatsCompletedEventHandler Implements IPartnerService.GetUserAdvancedStatsCompleted
    ''' <summary>
    ''' Raises the event with this service as sender; the Protected raiser lets derived classes
    ''' report completions the same way.
    ''' </summary>
    Protected Sub OnGetUserAdvancedStatsCompleted(e As GetUserAdvancedStatsCompletedEventArgs)
        RaiseEvent GetUserAdvancedStatsCompleted(Me, e)
    End Sub

    ''' <summary>
    ''' Raised by the async move-up method when starting the request fails with an XML-RPC fault,
    ''' and by its callback in every other case.
    ''' </summary>
    Public Event MoveUpMediaInUserGalleryCompleted As IPartnerService.MoveUpMediaInUserGalleryCompletedEventHandler Implements IPartnerService.MoveUpMediaInUserGalleryCompleted
    Protected Sub OnMoveUpMediaInUserGalleryCompleted(e As MoveUpMediaInUserGalleryCompletedEventArgs)
        RaiseEvent MoveUpMediaInUserGalleryCompleted(Me, e)
    End Sub
#End Region

#Region "Async Get methods"

    ''' <summary>
    ''' Period-based overload. The cache lookup gets the operation name, Authentication, session,
    ''' type, range and period, with Nothing in both date slots; the callback later stores the
    ''' result with the same argument order.
    ''' </summary>
    Public Sub GetUserAdvancedStatsAsync(sessionId As String, type As UserStatsType, range As UserStatsTimeRange, period As UserStatsDatePeriod,
                                         userState As Object) Implements IPartnerService.GetUserAdvancedStatsAsync
        ' An empty or Nothing session id is rejected through Code Contracts before any cache or
        ' network work is done.
        Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
        Try
            Dim value As UserAdvancedStats = GetResultFromCache(Of UserAdvancedStats)("GetUserAdvancedStats", Authentication, sessionId,
                                                                              type, range, period, Nothing, Nothing)
            ' A Nothing value from the cache is treated as a miss, so a real request is started.
            If value Is Nothing Then
                UserProxy.CookieContainer.Add(New Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
                ' Enum values go over the wire as strings from the helper classes, while the tuple
                ' keeps the typed values. Item4 holds the period and Item5/Item6 hold Nothing
                ' dates, the slot layout the shared callback reads back.
                UserProxy.BeginGetUserAdvancedStats(Authentication, sessionId, UserStatsTypes.GetTypeString(type),
                                                    UserStatsTimeRanges.GetString(range), UserStatsDatePeriods.GetString(period),
                                                    AddressOf GetUserAdvancedStatsCallBack, (New Tuple(Of String, UserStatsType,
                                                            UserStatsTimeRange, UserStatsDatePeriod?, DateTime?, DateTime?, Object)(
                                                                                                        sessionId, type, range, period,
                                                                                                         Nothing, Nothing, userState)))
            Else
                ' Cache hit: the event is raised on the caller's thread before this method
                ' returns, with both dates Nothing and Result True.
                OnGetUserAdvancedStatsCompleted(New GetUserAdvancedStatsCompletedEventArgs With {
                                                .Error = Nothing, .Result = True, .UserState = userState, .SessionId = sessionId,
                                                 .EndDate = Nothing, .Period = period, .Range = range, .StartDate = Nothing, .Type = type,
                                                 .UserStats = value})
            End If
        Catch ex As Exception
            ' Only XML-RPC faults thrown while starting the request become a failed event with the
            ' mapped Error. Any other exception is rethrown to the caller with its stack intact,
            ' and no event is raised for it.
            If TypeOf ex Is XmlRpcFaultException Then
                Dim fex As XmlRpcFaultException = DirectCast(ex, XmlRpcFaultException)
                OnGetUserAdvancedStatsCompleted(New GetUserAdvancedStatsCompletedEventArgs With {
                                                .Error = Mapper.Map(Of XmlRpcFaultException, [Error])(fex), .Result = False, .UserState = userState,
                                                 .SessionId = sessionId, .EndDate = Nothing, .Period = period, .Range = range,
                                                 .StartDate = Nothing, .Type = type, .UserStats = Nothing})
            Else : Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Date-range overload. It shares the event and the callback with the period overload, but
    ''' fills the date slots and leaves the period Nothing, both in the cache arguments and in the
    ''' tuple.
    ''' </summary>
    Public Sub GetUserAdvancedStatsAsync(sessionId As String, type As UserStatsType, range As UserStatsTimeRange, startDate As DateTime,
                                         endDate As DateTime, userState As Object) Implements IPartnerService.GetUserAdvancedStatsAsync
        Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
        ' The check compares full DateTime values, including the time of day.
        Contract.Requires(Of ArgumentException)(startDate <= endDate, "StartDate must be less than End Date.")
        Try
            Dim value As UserAdvancedStats = GetResultFromCache(Of UserAdvancedStats)("GetUserAdvancedStats", Authentication, sessionId,
                                                                              type, range, Nothing, startDate, endDate)
            If value Is Nothing Then
                ' Only the date part is sent. A start at 09:00 and an end at 17:00 on the same day
                ' pass the check above, and both become the same yyyy-MM-dd string.
                Dim sdate As String = startDate.ToString("yyyy-MM-dd")
                Dim edate As String = endDate.ToString("yyyy-MM-dd")
                UserProxy.CookieContainer.Add(New Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
                ' The period parameter is sent as String.Empty. The tuple stores the dates as
                ' non-null DateTime? values, so the callback's cache write and event carry them.
                UserProxy.BeginGetUserAdvancedStatsByDates(Authentication, sessionId, UserStatsTypes.GetTypeString(type),
                                                     UserStatsTimeRanges.GetString(range), String.Empty, sdate, edate,
                                                     AddressOf GetUserAdvancedStatsCallBack,
                                                     (New Tuple(Of String, UserStatsType, UserStatsTimeRange, UserStatsDatePeriod?, DateTime?, DateTime?, Object)(
                                                         sessionId, type, range, Nothing, startDate, endDate, userState)))
            Else
                OnGetUserAdvancedStatsCompleted(New GetUserAdvancedStatsCompletedEventArgs With {
                                                .Error = Nothing, .Result = True, .UserState = userState, .SessionId = sessionId,
                                                 .EndDate = endDate, .Period = Nothing, .Range = range, .StartDate = startDate, .Type = type,
                                                 .UserStats = value}) ' Period = Nothing in case of startDate and endDate
            End If
        Catch ex As Exception
            ' Same split as the period overload: a fault is reported through the event with the
            ' requested dates echoed, and anything else propagates.
            If TypeOf ex Is XmlRpcFaultException Then
                Dim fex As XmlRpcFaultException = DirectCast(ex, XmlRpcFaultException)
                OnGetUserAdvancedStatsCompleted(New GetUserAdvancedStatsCompletedEventArgs With {
                                                .Error = Mapper.Map(Of XmlRpcFaultException, [Error])(fex), .Result = False, .UserState = userState,
                                                 .SessionId = sessionId, .EndDate = endDate, .Period = Nothing, .Range = range,
                                                 .StartDate = startDate, .Type = type, .UserStats = Nothing}) ' Period = Nothing in case of startDate and endDate
            Else : Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shared completion path for both stats overloads: it rebuilds the request context from the
    ''' tuple, ends the call, maps and caches the result, then raises the event. The cast of
    ''' AsyncState sits outside the Try, so any state that is not the seven-item tuple throws there
    ''' and no event is raised.
    ''' </summary>
    Private Sub GetUserAdvancedStatsCallBack(asr As IAsyncResult)
        Dim result = DirectCast(asr, XmlRpcAsyncResult)
        ' ClientProtocol is the proxy instance that started the request; it is cast to IUser so
        ' its End method can be called.
        Dim proxy = DirectCast(result.ClientProtocol, IUser)
        Dim parameters = DirectCast(result.AsyncState, Tuple(Of String, UserStatsType, UserStatsTimeRange, UserStatsDatePeriod?, DateTime?, DateTime?, Object))
        Try
            ' Ending the call rethrows any fault, parse error or transport error from the request,
            ' and the Catch below turns each into a failed event.
            Dim xmlRpcStruct As XmlRpcStruct = proxy.EndGetUserAdvancedStats(asr)
            ' The mapping is given the requested type and range together with the raw struct, not
            ' the struct alone.
            Dim value As UserAdvancedStats = Mapper.Map(Of Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange), UserAdvancedStats)(
                                                New Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange)(
                                                    xmlRpcStruct, parameters.Item2, parameters.Item3))
            ' The cache write happens before the event is raised. Its arguments follow the lookup
            ' order: period slot, then the two dates, with Nothing in whichever slots the calling
            ' overload left empty.
            SetResultInCache("GetUserAdvancedStats", value, Authentication, parameters.Item1, parameters.Item2,
                                                           parameters.Item3, parameters.Item4, parameters.Item5, parameters.Item6)
            OnGetUserAdvancedStatsCompleted(New GetUserAdvancedStatsCompletedEventArgs With {
                                            .Error = Nothing, .Result = True, .UserState = parameters.Item7, .SessionId = parameters.Item1,
                                             .EndDate = parameters.Item6, .Period = parameters.Item4, .Range = parameters.Item3,
                                             .StartDate = parameters.Item5, .Type = parameters.Item2, .UserStats = value})
        Catch ex As Exception
            ' Exceptions other than faults and ill-formed XML are reported with their message.
            If TypeOf ex Is XmlRpcFaultException Then
                Dim fex As XmlRpcFaultException = DirectCast(ex, XmlRpcFaultException)
                OnGetUserAdvancedStatsCompleted(New GetUserAdvancedStatsCompletedEventArgs With {
                                                .Error = Mapper.Map(Of XmlRpcFaultException, [Error])(fex), .Result = False, .UserState = parameters.Item7, .SessionId = parameters.Item1,
                                                 .EndDate = parameters.Item6, .Period = parameters.Item4, .Range = parameters.Item3,
                                                 .StartDate = parameters.Item5, .Type = parameters.Item2, .UserStats = Nothing})
            ElseIf TypeOf ex Is XmlRpcIllFormedXmlException Then
                ' A response that cannot be parsed as XML is reported with the fixed code "21" and
                ' the message "Invalid Session Token". The blocking move methods throw the same
                ' code and message.
                OnGetUserAdvancedStatsCompleted(New GetUserAdvancedStatsCompletedEventArgs With {
                                                .Error = New [Error]() With {.Code = "21", .Message = "Invalid Session Token"},
                                                 .Result = False, .UserState = parameters.Item7, .SessionId = parameters.Item1,
                                                 .EndDate = parameters.Item6, .Period = parameters.Item4, .Range = parameters.Item3,
                                                 .StartDate = parameters.Item5, .Type = parameters.Item2, .UserStats = Nothing})
            Else
                OnGetUserAdvancedStatsCompleted(New GetUserAdvancedStatsCompletedEventArgs With {
                                                .Error = New [Error] With {.Code = "", .Message = ex.Message}, .Result = False, .UserState = parameters.Item7, .SessionId = parameters.Item1,
                                                 .EndDate = parameters.Item6, .Period = parameters.Item4, .Range = parameters.Item3,
                                                 .StartDate = parameters.Item5, .Type = parameters.Item2, .UserStats = Nothing})
            End If
        End Try
    End Sub

#End Region

#Region "Async Update methods"

    ''' <summary>
    ''' Blocking move-up: the proxy call runs on the caller's thread, and True is returned only when
    ''' it completes without an exception. A Nothing galleryId is sent as an empty string.
    ''' </summary>
    Public Function MoveUpMediaInUserGallery(sessionId As String, mediaId As Integer, galleryId As String) As Boolean Implements IPartnerService.MoveUpMediaInUserGallery
        Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
        Dim result As Boolean = False
        Try
            UserProxy.CookieContainer.Add(New Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
            UserProxy.MoveUpMediaInUserGallery(Authentication, sessionId, mediaId, If(galleryId Is Nothing, String.Empty, galleryId))
            result = True
        Catch ex As Exception
            ' An ill-formed XML response becomes a TelrolinException with code "21", wrapping the
            ' original exception. Every other exception goes to ManageException, and if that
            ' returns, the method returns False.
            If TypeOf ex Is XmlRpcIllFormedXmlException Then
                Throw New TelrolinException("Invalid Session Token", ex) With {.Code = "21"}
            Else
                ManageException(ex)
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Async move-up. Any Nothing galleryId is sent as an empty string, but the tuple keeps the
    ''' value as given, so completed events report Nothing rather than the empty string.
    ''' </summary>
    Public Sub MoveUpMediaInUserGalleryAsync(sessionId As String, mediaId As Integer, galleryId As String,
                                             userState As Object) Implements IPartnerService.MoveUpMediaInUserGalleryAsync
        Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
        Try
            UserProxy.CookieContainer.Add(New Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
            UserProxy.BeginMoveUpMediaInUserGallery(Authentication, sessionId, mediaId, If(galleryId Is Nothing, String.Empty, galleryId),
                AddressOf MoveUpMediaInUserGalleryCallBack,
                (New Tuple(Of String, Integer, String, Object)(sessionId, mediaId, galleryId, userState)))
        Catch ex As Exception
            ' Only faults thrown while starting the request are reported through the event; other
            ' exceptions reach the caller.
            If TypeOf ex Is XmlRpcFaultException Then
                Dim fex As XmlRpcFaultException = DirectCast(ex, XmlRpcFaultException)
                OnMoveUpMediaInUserGalleryCompleted(New MoveUpMediaInUserGalleryCompletedEventArgs With {
                                                .Error = Mapper.Map(Of XmlRpcFaultException, [Error])(fex), .Result = False,
                                                 .UserState = userState, .GalleryId = galleryId, .SessionId = sessionId, .MediaId = mediaId})
            Else : Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Completion path for async move-up. The AsyncState cast expects the four-item tuple built by
    ''' MoveUpMediaInUserGalleryAsync and runs before the Try.
    ''' </summary>
    Private Sub MoveUpMediaInUserGalleryCallBack(asr As IAsyncResult)
        Dim result = DirectCast(asr, XmlRpcAsyncResult)
        Dim proxy = DirectCast(result.ClientProtocol, IUser)
        Dim parameters = DirectCast(result.AsyncState, Tuple(Of String, Integer, String, Object))
        Try
            ' The End call is made only for its exceptions; returning normally is what sets Result
            ' to True.
            proxy.EndMoveUpMediaInUserGallery(asr)
            OnMoveUpMediaInUserGalleryCompleted(New MoveUpMediaInUserGalleryCompletedEventArgs With {
                .Error = Nothing, .Result = True, .UserState = parameters.Item4, .SessionId = parameters.Item1, .GalleryId = parameters.Item3,
                                             .MediaId = parameters.Item2})
        Catch ex As Exception
            ' Unlike the stats callback, ill-formed XML is not mapped to code 21 here; it is
            ' reported with its message.
            If TypeOf ex Is XmlRpcFaultException Then
                Dim fex As XmlRpcFaultException = DirectCast(ex, XmlRpcFaultException)
                OnMoveUpMediaInUserGalleryCompleted(New MoveUpMediaInUserGalleryCompletedEventArgs With {
                                                .Error = Mapper.Map(Of XmlRpcFaultException, [Error])(fex), .Result = False,
                                                 .GalleryId = parameters.Item3, .UserState = parameters.Item4, .SessionId = parameters.Item1,
                                                 .MediaId = parameters.Item2})
            Else
                OnMoveUpMediaInUserGalleryCompleted(New MoveUpMediaInUserGalleryCompletedEventArgs With {
                                                .Error = New [Error] With {.Code = "", .Message = ex.Message}, .Result = False,
                                                 .GalleryId = parameters.Item3, .UserState = parameters.Item4, .SessionId = parameters.Item1,
                                                 .MediaId = parameters.Item2})
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Blocking move-down follows the same rules as move-up: an empty galleryId replaces Nothing,
    ''' ill-formed XML is thrown as code "21", and other failures go through ManageException.
    ''' </summary>
    Public Function MoveDownMediaInUserGallery(sessionId As String, mediaId As Integer, galleryId As String) As Boolean Implements IPartnerService.MoveDownMediaInUserGallery
        Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
        Dim result As Boolean = False
        Try
            UserProxy.CookieContainer.Add(New Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
            UserProxy.MoveDownMediaInUserGallery(Authentication, sessionId, mediaId, If(galleryId Is Nothing, String.Empty, galleryId))
            result = True
        Catch ex As Exception
            If TypeOf ex Is XmlRpcIllFormedXmlException Then
                Throw New TelrolinException("Invalid Session Token", ex) With {.Code = "21"}
            Else
                ManageException(ex)
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Async move-down starts the request with MoveDownMediaInUserGalleryCallBack and the same
    ''' four-item tuple layout as move-up. A fault thrown while starting it is reported through the
    ''' move-down completed event.
    ''' </summary>
    Public Sub MoveDownMediaInUserGalleryAsync(sessionId As String, mediaId As Integer, galleryId As String, userState As Object) Implements IPartnerService.MoveDownMediaInUserGalleryAsync
        Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
        Try
            UserProxy.CookieContainer.Add(New Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
            UserProxy.BeginMoveDownMediaInUserGallery(Authentication, sessionId, mediaId, If(galleryId Is Nothing, String.Empty, galleryId),
                AddressOf MoveDownMediaInUserGalleryCallBack,
                (New Tuple(Of String, Integer, String, Object)(sessionId, mediaId, galleryId, userState)))
        Catch ex As Exception
            ' As with move-up, only an XML-RPC fault is turned into a failed event here; any other
            ' exception from starting the request is rethrown.
            If TypeOf ex Is XmlRpcFaultException Then
                Dim fex As XmlRpcFaultException = DirectCast(ex, XmlRpcFaultException)
                OnMoveDownMediaInUserGalleryCompleted(New MoveDownMediaInUserGalleryCompletedEventArgs With {
                                                .Error = Mapper.Map(Of XmlRpcFaultException, [Error])(fex), .Result = False,
                                                 .UserState = userState, .GalleryId = galleryId, .SessionId = sessionId, .MediaId = mediaId})
            Else : Throw
            End If
        End Try
    End Sub
#End Region

End Class
End Namespace
