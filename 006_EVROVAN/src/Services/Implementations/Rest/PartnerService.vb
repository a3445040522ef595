' Fetches partner category lists and tags from a REST service and reports every outcome through a
' completion event rather than a return value. Each request method first looks in the cache under
' an operation name plus the URL built by RequestUrlHelper. On a hit it raises the completion
' event at once, before returning. On a miss it hands the URL to the requester with a callback and
' a tuple holding the arguments and caller state, and the callback parses the JSON, maps it with
' AutoMapper, caches it under the same key and raises the event. WebExceptions become Error
' objects on a failed event, and other exceptions propagate.
Imports System.Net
Imports EVROVAN.Entities
Imports EVROVAN.Json
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.Utilities
Imports EVROVAN.Services.Implementations.Rest

Namespace Services.Implementations.Rest

    Partial Public Class PartnerService
        Inherits BaseService
        Implements IPartnerService

        ''' <summary>
        ''' Runs once, before the first instance or shared member is used, so the AutoMapper
        ''' mappings exist before any callback maps a reply. An exception from the mapping setup is
        ''' rethrown, so it surfaces as the type initialization error.
        ''' </summary>
        Shared Sub New()
            Try
                PartnerServiceMapping.DefineMapping()
            Catch ex As Exception
                Throw
            End Try
        End Sub


        ''' <summary>
        ''' Both constructors leave all instance setup to BaseService; the shared constructor has
        ''' already registered the mappings by the time either runs.
        ''' </summary>
        Public Sub New(ByVal apiKey As String, ByVal cacheAdapter As ICacheAdapter)
            MyBase.New(apiKey, cacheAdapter)
        End Sub

        Public Sub New(ByVal apiKey As String)
            MyBase.New(apiKey)
        End Sub

#Region "GetRepresentativeCategories"

        ''' <summary>
        ''' Wraps the parent id in a Nullable that has a value, so both the URL and the cache key
        ''' are built for that parent.
        ''' </summary>
        Public Sub GetRepresentativeCategoriesAsync(ByVal languageId As Integer, ByVal idCategoryParent As Integer, ByVal userState As Object) Implements IPartnerService.GetRepresentativeCategoriesAsync
            GetRepresentativeCategoriesAsync(languageId, New Nullable(Of Integer)(idCategoryParent), userState)
        End Sub

        ''' <summary>
        ''' Passes an empty Nullable (HasValue False), so the URL helper gets no parent id, and the
        ''' cache entry is whatever key that URL yields.
        ''' </summary>
        Public Sub GetRepresentativeCategoriesAsync(ByVal languageId As Integer, ByVal userState As Object) Implements IPartnerService.GetRepresentativeCategoriesAsync
            GetRepresentativeCategoriesAsync(languageId, New Nullable(Of Integer)(), userState)
        End Sub

        ''' <summary>
        ''' Shared core of both public overloads. The completion event fires synchronously on a
        ''' cache hit, or later from the callback on a miss. In both cases it fires exactly once per
        ''' call unless a non-web exception escapes.
        ''' </summary>
        Private Sub GetRepresentativeCategoriesAsync(ByVal languageId As Integer, ByVal idCategoryParent As Nullable(Of Integer), ByVal userState As Object)
            Try
                ' A result of Nothing means a cache miss; the key pairs the operation name with
                ' the full URL, so each language and parent combination is cached separately.
                Dim categories = GetResultFromCache(Of IEnumerable(Of Category))("GetRepresentativeCategories", RequestUrlHelper.GetRepresentativeCategoriesUrl(languageId, idCategoryParent), Nothing)

                If categories Is Nothing Then
                    ' The tuple carries language, parent and caller state so the callback can
                    ' rebuild the same URL for the cache key and echo the request back in the
                    ' event args.
                    Me._Requester.GetResponseAsync(RequestUrlHelper.GetRepresentativeCategoriesUrl(languageId, idCategoryParent), AddressOf GetRepresentativeCategoriesAsyncCallback, (New Tuple(Of Integer, Nullable(Of Integer), Object)(languageId, idCategoryParent, userState)), "GET", Nothing)
                    ' Leaving here stops the cached-result event from firing; the callback raises
                    ' the event for this request instead.
                    Exit Sub
                End If

                OnGetRepresentativeCategoriesCompleted(New GetRepresentativeCategoriesCompletedEventArgs() With {.Error = Nothing, .Result = True, .Categories = categories, .UserState = userState, .LanguageId = languageId, .CategoryParentId = idCategoryParent})
            Catch ex As Exception
                ' Only a WebException thrown while checking the cache or starting the request
                ' becomes a failed event; any other exception is rethrown with its original stack.
                If TypeOf ex Is WebException Then
                    Dim wEx As WebException = DirectCast(ex, WebException)

                    OnGetRepresentativeCategoriesCompleted(New GetRepresentativeCategoriesCompletedEventArgs() With {.Error = CreateErrorFromWebException(wEx), .Result = False, .Categories = Nothing, .UserState = userState, .LanguageId = languageId, .CategoryParentId = idCategoryParent})
                Else
                    Throw
                End If
            End Try
        End Sub

        Private Sub GetRepresentativeCategoriesAsyncCallback(ByVal responseString As String, ByVal ex As Exception, ByVal stateObject As Object)
            ' The cast matches only the Tuple(Of Integer, Nullable(Of Integer), Object) built on
            ' the request path; any other state object would throw InvalidCastException here.
            Dim state = DirectCast(stateObject, Tuple(Of Integer, Nullable(Of Integer), Object))

            If ex Is Nothing Then
                ' The categories reply is parsed as one JSON object, and the mapping turns that
                ' single object into a collection of Category.
                Dim parsedObject = _JsonParser.ParseIntoSingleObject(responseString)

                If parsedObject IsNot Nothing Then
                    Dim categories As IEnumerable(Of Category) = AutoMapper.Mapper.Map(Of JsonObject, IEnumerable(Of Category))(parsedObject)

                    ' The URL is rebuilt from the same language and parent values, so it yields
                    ' the key that the lookup used. For example, language 2 with no parent is
                    ' stored exactly where the next no-parent call for language 2 will look.
                    SetResultInCache(Of IEnumerable(Of Category))("GetRepresentativeCategories", RequestUrlHelper.GetRepresentativeCategoriesUrl(state.Item1, state.Item2), categories)
                    OnGetRepresentativeCategoriesCompleted(New GetRepresentativeCategoriesCompletedEventArgs() With {.Error = Nothing, .UserState = state.Item3, .Result = True, .Categories = categories, .CategoryParentId = state.Item2, .LanguageId = state.Item1})
                Else

                    ' An unparsable reply gives a failed event with an empty code and the default
                    ' message; nothing is cached, so the next call asks the server again.
                    OnGetRepresentativeCategoriesCompleted(New GetRepresentativeCategoriesCompletedEventArgs() With {.Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()}, .UserState = state.Item3, .Result = False, .Categories = Nothing, .LanguageId = state.Item1, .CategoryParentId = state.Item2})
                End If
            ElseIf TypeOf ex Is WebException Then
                Dim wEx As WebException = DirectCast(ex, WebException)

                OnGetRepresentativeCategoriesCompleted(New GetRepresentativeCategoriesCompletedEventArgs() With {.Error = CreateErrorFromWebException(wEx), .Result = False, .UserState = state.Item3, .Categories = Nothing, .LanguageId = state.Item1, .CategoryParentId = state.Item2})
            Else
                ' Exceptions other than WebException are not turned into events, so for that
                ' request no completion event is raised at all.
                Throw ex
            End If
        End Sub

        ''' <summary>
        ''' Subscribers receive both cached and fetched results; Result True with Error Nothing
        ''' marks success, and UserState tells apart concurrent requests sharing this handler.
        ''' </summary>
        Public Event GetRepresentativeCategoriesCompleted As IPartnerService.GetRepresentativeCategoriesCompletedEventHandler Implements IPartnerService.GetRepresentativeCategoriesCompleted

        Protected Sub OnGetRepresentativeCategoriesCompleted(ByVal e As GetRepresentativeCategoriesCompletedEventArgs)
            ' RaiseEvent does nothing when no handler is attached, so a request made before
            ' subscribing loses its result.
            RaiseEvent GetRepresentativeCategoriesCompleted(Me, e)
        End Sub
#End Region

#Region "GetConceptualCategories"

        ''' <summary>
        ''' Same flow as the representative categories, but under the "GetConceptualCategories"
        ''' cache name and URL, so the two category kinds never share cache entries.
        ''' </summary>
        Public Sub GetConceptualCategoriesAsync(ByVal languageId As Integer, ByVal idCategoryParent As Integer, ByVal userState As Object) Implements IPartnerService.GetConceptualCategoriesAsync
            GetConceptualCategoriesAsync(languageId, New Nullable(Of Integer)(idCategoryParent), userState)
        End Sub

        Public Sub GetConceptualCategoriesAsync(ByVal languageId As Integer, ByVal userState As Object) Implements IPartnerService.GetConceptualCategoriesAsync
            GetConceptualCategoriesAsync(languageId, New Nullable(Of Integer)(), userState)
        End Sub

        ''' <summary>
        ''' Differs from the representative path only in the URL helper, the cache name, the
        ''' callback and the event raised.
        ''' </summary>
        Private Sub GetConceptualCategoriesAsync(ByVal languageId As Integer, ByVal idCategoryParent As Nullable(Of Integer), ByVal userState As Object)
            Try
                Dim categories = GetResultFromCache(Of IEnumerable(Of Category))("GetConceptualCategories", RequestUrlHelper.GetConceptualCategoriesUrl(languageId, idCategoryParent), Nothing)

                If categories Is Nothing Then
                    ' As with representative categories, the tuple lets the callback rebuild this
                    ' URL as the cache key and fill the event args.
                    Me._Requester.GetResponseAsync(RequestUrlHelper.GetConceptualCategoriesUrl(languageId, idCategoryParent), AddressOf GetConceptualCategoriesAsyncCallback, (New Tuple(Of Integer, Nullable(Of Integer), Object)(languageId, idCategoryParent, userState)), "GET", Nothing)
                    Exit Sub
                End If

                OnGetConceptualCategoriesCompleted(New GetConceptualCategoriesCompletedEventArgs() With {.Error = Nothing, .Result = True, .Categories = categories, .UserState = userState, .LanguageId = languageId, .CategoryParentId = idCategoryParent})
            Catch ex As Exception
                ' A synchronous WebException becomes a failed event carrying the request's
                ' language, parent and user state; other exceptions are rethrown.
                If TypeOf ex Is WebException Then
                    Dim wEx As WebException = DirectCast(ex, WebException)

                    OnGetConceptualCategoriesCompleted(New GetConceptualCategoriesCompletedEventArgs() With {.Error = CreateErrorFromWebException(wEx), .Result = False, .Categories = Nothing, .UserState = userState, .LanguageId = languageId, .CategoryParentId = idCategoryParent})
                Else
                    Throw
                End If
            End Try
        End Sub

        Private Sub GetConceptualCategoriesAsyncCallback(ByVal responseString As String, ByVal ex As Exception, ByVal stateObject As Object)
            ' The state must be the tuple built in GetConceptualCategoriesAsync, or the cast
            ' throws.
            Dim state = DirectCast(stateObject, Tuple(Of Integer, Nullable(Of Integer), Object))

            If ex Is Nothing Then
                Dim parsedObject = _JsonParser.ParseIntoSingleObject(responseString)

                If parsedObject IsNot Nothing Then
                    ' Relies on the same JsonObject to IEnumerable(Of Category) map as the
                    ' representative callback.
                    Dim categories As IEnumerable(Of Category) = AutoMapper.Mapper.Map(Of JsonObject, IEnumerable(Of Category))(parsedObject)

                    SetResultInCache(Of IEnumerable(Of Category))("GetConceptualCategories", RequestUrlHelper.GetConceptualCategoriesUrl(state.Item1, state.Item2), categories)
                    OnGetConceptualCategoriesCompleted(New GetConceptualCategoriesCompletedEventArgs() With {.Error = Nothing, .UserState = state.Item3, .Result = True, .Categories = categories, .CategoryParentId = state.Item2, .LanguageId = state.Item1})
                Else

                    ' A parse failure is reported, not cached, so a later call retries the
                    ' request.
                    OnGetConceptualCategoriesCompleted(New GetConceptualCategoriesCompletedEventArgs() With {.Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()}, .UserState = state.Item3, .Result = False, .Categories = Nothing, .LanguageId = state.Item1, .CategoryParentId = state.Item2})
                End If
            ElseIf TypeOf ex Is WebException Then
                Dim wEx As WebException = DirectCast(ex, WebException)

                OnGetConceptualCategoriesCompleted(New GetConceptualCategoriesCompletedEventArgs() With {.Error = CreateErrorFromWebException(wEx), .Result = False, .UserState = state.Item3, .Categories = Nothing, .LanguageId = state.Item1, .CategoryParentId = state.Item2})
            Else
                ' Non-web errors escape the callback without raising
                ' GetConceptualCategoriesCompleted.
                Throw ex
            End If
        End Sub

        Public Event GetConceptualCategoriesCompleted As IPartnerService.GetConceptualCategoriesCompletedEventHandler Implements IPartnerService.GetConceptualCategoriesCompleted

        Protected Sub OnGetConceptualCategoriesCompleted(ByVal e As GetConceptualCategoriesCompletedEventArgs)
            RaiseEvent GetConceptualCategoriesCompleted(Me, e)
        End Sub

#End Region

#Region "GetTags"

        ''' <summary>
        ''' Has no private overload: the cache key and URL come from the language and tag type, so
        ''' each language and tag type pair is cached on its own.
        ''' </summary>
        Public Sub GetTagsAsync(ByVal languageId As Integer, ByVal tagType As TagType, ByVal userState As Object) Implements IPartnerService.GetTagsAsync
            Try
                Dim tags = GetResultFromCache(Of IEnumerable(Of Tag))("GetTags", RequestUrlHelper.GetTagsUrl(languageId, tagType), Nothing)

                If tags Is Nothing Then
                    ' Tag type rides in the state tuple in place of the parent id, so the callback
                    ' can rebuild the same tags URL for the cache key.
                    Me._Requester.GetResponseAsync(RequestUrlHelper.GetTagsUrl(languageId, tagType), AddressOf GetTagsAsyncCallback, (New Tuple(Of Integer, TagType, Object)(languageId, tagType, userState)), "GET", Nothing)
                    Exit Sub
                End If

                OnGetTagsCompleted(New GetTagsCompletedEventArgs() With {.Error = Nothing, .Result = True, .Tags = tags, .UserState = userState, .LanguageId = languageId, .Type = tagType})
            Catch ex As Exception
                ' As in the category methods, only a WebException raised before the request is
                ' handed off becomes a failed GetTagsCompleted event.
                If TypeOf ex Is WebException Then
                    Dim wEx As WebException = DirectCast(ex, WebException)

                    OnGetTagsCompleted(New GetTagsCompletedEventArgs() With {.Error = CreateErrorFromWebException(wEx), .Result = False, .Tags = Nothing, .UserState = userState, .LanguageId = languageId, .Type = tagType})
                Else
                    Throw
                End If
            End Try
        End Sub

        Private Sub GetTagsAsyncCallback(ByVal responseString As String, ByVal ex As Exception, ByVal stateObject As Object)
            ' The cast must match the Tuple(Of Integer, TagType, Object) built in GetTagsAsync.
            Dim state = DirectCast(stateObject, Tuple(Of Integer, TagType, Object))

            If ex Is Nothing Then
                ' Unlike the category replies, the tags reply is parsed as a JSON array, and each
                ' element is mapped to one Tag.
                Dim jsonObjects = _JsonParser.ParseIntoArrayObjects(responseString)

                If jsonObjects IsNot Nothing Then
                    Dim tags As IEnumerable(Of Tag) = AutoMapper.Mapper.Map(Of IEnumerable(Of JsonObject), IEnumerable(Of Tag))(jsonObjects)

                    ' Stored under the key rebuilt from the echoed language and tag type, so the
                    ' next matching GetTagsAsync call completes from the cache.
                    SetResultInCache(Of IEnumerable(Of Tag))("GetTags", RequestUrlHelper.GetTagsUrl(state.Item1, state.Item2), tags)
                    OnGetTagsCompleted(New GetTagsCompletedEventArgs() With {.Error = Nothing, .UserState = state.Item3, .Result = True, .Tags = tags, .Type = state.Item2, .LanguageId = state.Item1})
                Else

                    ' A Nothing parse result yields Result False with the default message and no
                    ' tags; the cache is left untouched.
                    OnGetTagsCompleted(New GetTagsCompletedEventArgs() With {.Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()}, .UserState = state.Item3, .Result = False, .Tags = Nothing, .LanguageId = state.Item1, .Type = state.Item2})
                End If
            ElseIf TypeOf ex Is WebException Then
                Dim wEx As WebException = DirectCast(ex, WebException)

                OnGetTagsCompleted(New GetTagsCompletedEventArgs() With {.Error = CreateErrorFromWebException(wEx), .Result = False, .UserState = state.Item3, .Tags = Nothing, .LanguageId = state.Item1, .Type = state.Item2})
            Else
                ' Other exceptions propagate out of the callback and no GetTagsCompleted event is
                ' raised for the request.
                Throw ex
            End If
        End Sub

        Public Event GetTagsCompleted As IPartnerService.GetTagsCompletedEventHandler Implements IPartnerService.GetTagsCompleted

        ''' <summary>
        ''' Every completion path for tags, whether cached, fetched or failed, goes through this
        ''' method.
        ''' </summary>
        Protected Sub OnGetTagsCompleted(ByVal e As GetTagsCompletedEventArgs)
            RaiseEvent GetTagsCompleted(Me, e)
        End Sub

#End Region

    End Class

End Namespace
