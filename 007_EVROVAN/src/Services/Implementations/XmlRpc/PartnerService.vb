' Wraps an XML-RPC search proxy behind IPartnerService and offers representative categories,
' conceptual categories and tags as blocking calls, plus event-based asynchronous forms for the
' two category lookups. Blocking calls hand ExecuteQuery a query name, a lambda that calls the
' proxy, and key arguments made of Authentication, the language id and the parent id or tag type.
' Async calls first look up the cache with the same name and key values. On a miss they begin the
' proxy call and pass a tuple of language, parent id and user state. The callback ends the call,
' maps the XmlRpcStruct to entities with AutoMapper, stores them under that key and raises the
' completed event.
Imports System.Diagnostics.Contracts
Imports AutoMapper
Imports CookComputing.XmlRpc
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.XmlRpc.Interfaces

Namespace Services.Implementations.XmlRpc
    Partial Public Class PartnerService
        Inherits BaseService
        Implements IPartnerService

        ''' <summary>
        ''' Runs once per application domain, before any instance exists, so every Mapper.Map call
        ''' below finds the mappings already registered. An exception from the registration is
        ''' rethrown, so it surfaces as the type initialization error with its real cause.
        ''' </summary>
        Shared Sub New()
            Try
                Call PartnerServiceMapping.DefineMapping()
            Catch e As Exception
                Throw
            End Try
        End Sub

#Region "ctors"

        ''' <summary>
        ''' Each constructor lets the base class set up the cache adapter and/or API key first, then
        ''' creates the proxies, so the proxy fields are set before any query method can run.
        ''' </summary>
        Public Sub New(cacheAdapter As ICacheAdapter)
            MyBase.New(cacheAdapter)

            Call CreateProxies()
        End Sub

        Public Sub New(apiKey As String, cacheAdapter As ICacheAdapter)
            MyBase.New(apiKey, cacheAdapter)

            Call CreateProxies()
        End Sub

        ''' <summary>
        ''' No base constructor is named here, so the base parameterless constructor runs before the
        ''' proxies are created.
        ''' </summary>
        Public Sub New()
            Call CreateProxies()
        End Sub

        Public Sub New(apiKey As String)
            MyBase.New(apiKey)

            Call CreateProxies()
        End Sub

#End Region

#Region "Internal Proxies"

        ''' <summary>
        ''' Only the media-data and user proxies are assigned here; the category and tag methods
        ''' below call SearchProxy, which this method does not set.
        ''' </summary>
        Private Sub CreateProxies()
            MediaDataProxy = CreateProxy(Of IMediaData)()
            UserProxy = CreateProxy(Of IUser)()
        End Sub


#End Region

#Region "Methods"

#Region "GetRepresentativeCategories"
        ''' <summary>
        ''' Returns the representative categories under one parent, or at the root when no parent is
        ''' given; the result may come from ExecuteQuery's handling of the cache key rather than
        ''' from a fresh service call.
        ''' </summary>
        Public Function GetRepresentativeCategories(
            languageId As Integer,
            Optional idCategoryParent As Integer? = Nothing) As IEnumerable(Of Entities.Category) _
            Implements IPartnerService.GetRepresentativeCategories

            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            ' A missing parent passes and explicit values must be positive, so 5 passes while 0
            ' and -1 are rejected; this keeps 0 free to mean "root" in the key below.
            Contract.Requires(Of ArgumentException)(Not idCategoryParent.HasValue OrElse idCategoryParent.Value > 0, "Id Category Parent must be grater then zero!")

            Dim categories As IEnumerable(Of Entities.Category) = Nothing

            Try
                ' A missing parent becomes 0, so a root request for language 1 uses the key values
                ' (Authentication, 1, 0), the same values the async path reads and writes.
                Dim categoryParent = If(idCategoryParent, 0)

                categories = ExecuteQuery(Of IEnumerable(Of Entities.Category)) _
                             (
                                 "GetRepresentativeCategories",
                                 Function()
                                     Return SearchProxy.GetCategories1(
                                         Authentication,
                                         languageId,
                                         categoryParent)
                                 End Function,
                                 Authentication, languageId, categoryParent)
            Catch e As Exception
                ' If ManageException returns instead of throwing, categories is still Nothing and
                ' the caller receives Nothing.
                ManageException(e)
            End Try

            Return categories
        End Function

        ''' <summary>
        ''' Runs when the BeginGetCategories1 request completes, not on the call stack of the Async
        ''' method, so every outcome is reported through the completed event and nothing is thrown
        ''' to a caller.
        ''' </summary>
        Private Sub GetRepresentativeCategoriesCallBack(asr As IAsyncResult)
            Dim xasr = CType(asr, XmlRpcAsyncResult)
            ' The End call is made on the proxy object recorded in the async result, the one that
            ' began the request.
            Dim proxy = DirectCast(xasr.ClientProtocol, ISearch)
            ' This cast relies on the Begin call always passing a Tuple of (languageId,
            ' categoryParent, userState); another state type would throw here, outside the Try.
            Dim state = CType(xasr.AsyncState, Tuple(Of Integer, Integer, Object))

            Try
                Dim response = proxy.EndGetCategories1(asr)
                ' This needs the mappings that the shared constructor registered before any
                ' instance existed.
                Dim categories = Mapper.Map(Of XmlRpcStruct, IEnumerable(Of Entities.Category))(response)

                ' The entry uses the same name and key values that
                ' GetRepresentativeCategoriesAsyncInternal reads, so the next async request for
                ' this language and parent is served from the cache.
                Call SetResultInCache(
                    Of IEnumerable(Of Entities.Category)) _
                    (
                        "GetRepresentativeCategories",
                        categories,
                        Authentication, state.Item1, state.Item2)

                ' The event is raised only after the cache write, so handlers that call the async
                ' method again find the cached result.
                Call OnGetRepresentativeCategoriesCompleted(
                    New GetRepresentativeCategoriesCompletedEventArgs With {
                        .Error = Nothing,
                        .Result = True,
                        .Categories = categories,
                        .UserState = state.Item3
                    })
            Catch e As Exception
                ' Service faults become failed results with a mapped Error and no Categories;
                ' anything else with its message.
                If TypeOf e Is XmlRpcFaultException Then
                    Dim xe = DirectCast(e, XmlRpcFaultException)

                    Call OnGetRepresentativeCategoriesCompleted(
                        New GetRepresentativeCategoriesCompletedEventArgs With {
                            .Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xe),
                            .Result = False,
                            .UserState = state.Item3
                        })
                Else
                    OnGetRepresentativeCategoriesCompleted(
                        New GetRepresentativeCategoriesCompletedEventArgs With {
                            .Error = New [Error] With {.Code = "", .Message = e.Message},
                            .Result = False,
                            .UserState = state.Item3
                        })
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Raising goes through this protected method so that both the callback and the cache-hit
        ''' path report results the same way.
        ''' </summary>
        Protected Sub OnGetRepresentativeCategoriesCompleted(e As GetRepresentativeCategoriesCompletedEventArgs)
            RaiseEvent GetRepresentativeCategoriesCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' The overload without a parent asks for the root categories; Nothing is passed on and
        ''' later keyed as 0.
        ''' </summary>
        Public Sub GetRepresentativeCategoriesAsync(languageId As Integer, userState As Object) _
            Implements IPartnerService.GetRepresentativeCategoriesAsync
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")

            GetRepresentativeCategoriesAsyncInternal(languageId, Nothing, userState)
        End Sub

        Public Sub GetRepresentativeCategoriesAsync(languageId As Integer, idCategoryParent As Integer, userState As Object) _
            Implements IPartnerService.GetRepresentativeCategoriesAsync
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            ' An explicit parent must be positive, which keeps it distinct from the 0 that stands
            ' for "no parent".
            Contract.Requires(Of ArgumentException)(idCategoryParent > 0, "Id Category Parent must be grater then zero!")

            GetRepresentativeCategoriesAsyncInternal(languageId, idCategoryParent, userState)
        End Sub

        ''' <summary>
        ''' On a cache hit the completed event is raised at once, before this method returns; on a
        ''' miss it is raised later from the callback.
        ''' </summary>
        Protected Sub GetRepresentativeCategoriesAsyncInternal(languageId As Integer, idCategoryParent As Integer?, userState As Object)
            Try
                ' The key is built from the same name and values that the callback stores, so a
                ' result cached by an earlier async request is found here.
                Dim categories = GetResultFromCache(Of IEnumerable(Of Entities.Category)) _
                                 (
                                     "GetRepresentativeCategories",
                                     Authentication, languageId, If(idCategoryParent, 0))

                If categories Is Nothing Then
                    Dim categoryParent = 0
                    ' Turns a missing parent into 0, matching the key used for the cache lookup
                    ' above.
                    If idCategoryParent.HasValue Then categoryParent = idCategoryParent.Value

                    ' The tuple carries the key values and the caller's state to the callback,
                    ' which has no other access to them.
                    SearchProxy.BeginGetCategories1(
                        Authentication, languageId, categoryParent,
                        AddressOf GetRepresentativeCategoriesCallBack,
                        New Tuple(Of Integer, Integer, Object)(languageId, categoryParent, userState))
                Else
                    Call OnGetRepresentativeCategoriesCompleted(
                        New GetRepresentativeCategoriesCompletedEventArgs With {
                            .Error = Nothing,
                            .Result = True,
                            .Categories = categories,
                            .UserState = userState
                        })
                End If
            Catch e As Exception
                ' Only service faults become a failed event here; other exceptions are rethrown to
                ' the caller of the Async method, which is still on the stack.
                If TypeOf e Is XmlRpcFaultException Then
                    Dim xe = DirectCast(e, XmlRpcFaultException)

                    Call OnGetRepresentativeCategoriesCompleted(
                        New GetRepresentativeCategoriesCompletedEventArgs With {
                            .Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xe),
                            .Result = False,
                            .UserState = userState
                        })
                Else
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Handlers get this service as sender and event args holding Result, Error, Categories and
        ''' the caller's UserState.
        ''' </summary>
        Public Event GetRepresentativeCategoriesCompleted As IPartnerService.GetRepresentativeCategoriesCompletedEventHandler _
            Implements IPartnerService.GetRepresentativeCategoriesCompleted

#End Region

#Region "GetConceptualCategories"
        ''' <summary>
        ''' Works like GetRepresentativeCategories but calls GetCategories2 and uses its own query
        ''' name, so entries for the two lookups stay apart even with identical language and parent
        ''' values.
        ''' </summary>
        Public Function GetConceptualCategories(
            languageId As Integer,
            Optional idCategoryParent As Integer? = Nothing) As IEnumerable(Of Entities.Category) _
            Implements IPartnerService.GetConceptualCategories

            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            ' As in the representative lookup, only a missing or positive parent is accepted, and
            ' a missing one becomes 0 in the key.
            Contract.Requires(Of ArgumentException)(Not idCategoryParent.HasValue OrElse idCategoryParent.Value > 0, "Id Category Parent must be grater then zero!")

            Dim categories As IEnumerable(Of Entities.Category) = Nothing

            Try
                Dim categoryParent = If(idCategoryParent, 0)

                categories = ExecuteQuery(Of IEnumerable(Of Entities.Category)) _
                             (
                                 "GetConceptualCategories",
                                 Function()
                                     Return SearchProxy.GetCategories2(
                                         Authentication,
                                         languageId,
                                         categoryParent)
                                 End Function,
                                 Authentication, languageId, categoryParent)
            Catch e As Exception
                ' If ManageException does not throw, Nothing is returned.
                ManageException(e)
            End Try

            Return categories
        End Function

        ''' <summary>
        ''' Completion handler for BeginGetCategories2; it reports success or failure through
        ''' GetConceptualCategoriesCompleted and never throws to a caller.
        ''' </summary>
        Private Sub GetConceptualCategoriesCallBack(asr As IAsyncResult)
            Dim xasr = CType(asr, XmlRpcAsyncResult)
            Dim proxy = DirectCast(xasr.ClientProtocol, ISearch)
            ' The tuple comes from GetConceptualCategoriesAsyncInternal and holds (languageId,
            ' categoryParent, userState).
            Dim state = CType(xasr.AsyncState, Tuple(Of Integer, Integer, Object))

            Try
                Dim response = proxy.EndGetCategories2(asr)
                Dim categories = Mapper.Map(Of XmlRpcStruct, IEnumerable(Of Entities.Category))(response)

                ' Cached under "GetConceptualCategories" with the same values the async lookup
                ' uses, so a repeat request skips the service.
                Call SetResultInCache(
                    Of IEnumerable(Of Entities.Category)) _
                    (
                        "GetConceptualCategories",
                        categories,
                        Authentication, state.Item1, state.Item2)

                Call OnGetConceptualCategoriesCompleted(
                    New GetConceptualCategoriesCompletedEventArgs With {
                        .Error = Nothing,
                        .Result = True,
                        .Categories = categories,
                        .UserState = state.Item3
                    })
            Catch e As Exception
                ' Service faults become failed results with a mapped Error; other exceptions
                ' with their message.
                If TypeOf e Is XmlRpcFaultException Then
                    Dim xe = DirectCast(e, XmlRpcFaultException)

                    Call OnGetConceptualCategoriesCompleted(
                        New GetConceptualCategoriesCompletedEventArgs With {
                            .Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xe),
                            .Result = False,
                            .UserState = state.Item3
                        })
                Else
                    OnGetConceptualCategoriesCompleted(
                        New GetConceptualCategoriesCompletedEventArgs With {
                            .Error = New [Error] With {.Code = "", .Message = e.Message},
                            .Result = False,
                            .UserState = state.Item3
                        })
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Shared by the callback and the cache-hit path so both raise the event the same way.
        ''' </summary>
        Protected Sub OnGetConceptualCategoriesCompleted(e As GetConceptualCategoriesCompletedEventArgs)
            RaiseEvent GetConceptualCategoriesCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' The overload without a parent requests the root conceptual categories, keyed with a
        ''' parent of 0.
        ''' </summary>
        Public Sub GetConceptualCategoriesAsync(languageId As Integer, userState As Object) _
            Implements IPartnerService.GetConceptualCategoriesAsync
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")

            GetConceptualCategoriesAsyncInternal(languageId, Nothing, userState)
        End Sub

        Public Sub GetConceptualCategoriesAsync(languageId As Integer, idCategoryParent As Integer, userState As Object) _
            Implements IPartnerService.GetConceptualCategoriesAsync
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            ' Explicit parents must be positive; 0 is reserved for the root key.
            Contract.Requires(Of ArgumentException)(idCategoryParent > 0, "Id Category Parent must be grater then zero!")

            GetConceptualCategoriesAsyncInternal(languageId, idCategoryParent, userState)
        End Sub

        ''' <summary>
        ''' A cache hit raises the completed event synchronously; a miss begins the remote call and
        ''' returns without waiting.
        ''' </summary>
        Protected Sub GetConceptualCategoriesAsyncInternal(languageId As Integer, idCategoryParent As Integer?, userState As Object)
            Try
                ' Must match the name and key values used by SetResultInCache in the callback, or
                ' cached results would never be found.
                Dim categories = GetResultFromCache(Of IEnumerable(Of Entities.Category)) _
                                 (
                                     "GetConceptualCategories",
                                     Authentication, languageId, If(idCategoryParent, 0))

                If categories Is Nothing Then
                    Dim categoryParent = 0
                    If idCategoryParent.HasValue Then categoryParent = idCategoryParent.Value

                    SearchProxy.BeginGetCategories2(
                        Authentication, languageId, categoryParent,
                        AddressOf GetConceptualCategoriesCallBack,
                        New Tuple(Of Integer, Integer, Object)(languageId, categoryParent, userState))
                Else
                    Call OnGetConceptualCategoriesCompleted(
                        New GetConceptualCategoriesCompletedEventArgs With {
                            .Error = Nothing,
                            .Result = True,
                            .Categories = categories,
                            .UserState = userState
                        })
                End If
            Catch e As Exception
                ' Non-fault exceptions are rethrown to the caller, unlike in the callback, where
                ' every error becomes an event.
                If TypeOf e Is XmlRpcFaultException Then
                    Dim xe = DirectCast(e, XmlRpcFaultException)

                    Call OnGetConceptualCategoriesCompleted(
                        New GetConceptualCategoriesCompletedEventArgs With {
                            .Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xe),
                            .Result = False,
                            .UserState = userState
                        })
                Else
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Raised once per async request, either from the cache-hit path or from the completion
        ''' callback.
        ''' </summary>
        Public Event GetConceptualCategoriesCompleted As IPartnerService.GetConceptualCategoriesCompletedEventHandler _
            Implements IPartnerService.GetConceptualCategoriesCompleted

#End Region

#Region "GetTags"
        ''' <summary>
        ''' Returns the tags of one type for a language; only a blocking form exists here, with no
        ''' async overloads or completed event.
        ''' </summary>
        Public Function GetTags(
            languageId As Integer,
            tagType As Entities.TagType) As IEnumerable(Of Entities.Tag) _
            Implements IPartnerService.GetTags

            ' No check is made on tagType; its type string is passed to the service and the value is
            ' part of the key arguments.
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")

            Dim tags As IEnumerable(Of Entities.Tag) = Nothing

            Try
                tags = ExecuteQuery(Of IEnumerable(Of Entities.Tag)) _
                       (
                           "GetTags",
                           Function()
                               ' Entities.TagTypes.GetTypeString turns the enum into the string
                               ' the service expects, while the key arguments below keep the enum
                               ' value itself.
                               Return SearchProxy.GetTags(
                                   Authentication, languageId, Entities.TagTypes.GetTypeString(tagType))
                           End Function,
                           Authentication, languageId, tagType)
            Catch e As Exception
                ' If ManageException returns without throwing, tags is still Nothing and is
                ' returned as is.
                ManageException(e)
            End Try

            Return tags
        End Function
#End Region

#End Region

    End Class
End Namespace
