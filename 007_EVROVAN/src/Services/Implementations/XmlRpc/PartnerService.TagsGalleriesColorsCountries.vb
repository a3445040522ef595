' Serves four lookup lists (tags, galleries, colors and countries) from an XML-RPC search proxy,
' consulting a cache before going to the server. Each async method builds a cache key from the
' method name, Authentication and its arguments. On a hit it raises the matching Completed event
' at once. On a miss it calls the proxy's Begin method, passing a Tuple that holds the arguments
' and userState. The callback unpacks that Tuple, maps the reply with AutoMapper, caches tags and
' galleries, and raises the event. The synchronous functions pass a lambda and the same key parts
' to ExecuteQuery, and hand any exception to ManageException.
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


#Region "GetTags"

    ''' <summary>
    ''' The cache key uses the TagType enum value, while the server receives its string form.
    ''' Completion can therefore be raised on the calling thread (cache hit or fault) or later from
    ''' GetTagsCallBack.
    ''' </summary>
    Public Sub GetTagsAsync(ByVal languageId As Integer, ByVal tagType As TagType, ByVal userState As Object) Implements IPartnerService.GetTagsAsync
        Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")

        Try
            ' The string is computed once, so the enum stays the cache key and only the text goes
            ' over the wire.
            Dim strTagType  = Entities.TagTypes.GetTypeString(tagType)

            'Verific daca datele le am deja in cache
            Dim tags = GetResultFromCache(Of IEnumerable(Of Tag))("GetTags", Authentication, languageId, tagType)

            ' On a miss the Tuple carries languageId, tagType and userState as Item1 to Item3.
            ' GetTagsCallBack casts to exactly this shape, so any change must be made in both
            ' places.
            If tags Is Nothing Then
                'Nu le am in cache, apelez functia
                SearchProxy.BeginGetTags(Authentication, languageId, strTagType, AddressOf GetTagsCallBack, New Tuple(Of Integer, TagType, Object)(languageId, tagType, userState))

            Else
                ' Avem cache, apelez OnComplete
                OnGetTagsCompleted(New GetTagsCompletedEventArgs() With {.Error = Nothing, .Result = True, .Tags = tags, .UserState = userState})
            End If

        Catch ex As Exception
            ' Only XML-RPC faults become a completed event, with Result False and the fault mapped
            ' to [Error]. This needs an AutoMapper map for that pair. Any other exception
            ' goes to the caller.
            If TypeOf ex Is XmlRpcFaultException Then
                Dim faultEx = CType(ex, XmlRpcFaultException)
                OnGetTagsCompleted(New GetTagsCompletedEventArgs With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(faultEx), .Result = False, .UserState = userState})

            Else
                ' A bare Throw keeps the original stack trace for the caller.
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the Begin call finishes. The library's XmlRpcAsyncResult exposes the proxy that
    ''' started the request as ClientProtocol, so End can be called on that same proxy.
    ''' </summary>
    Private Sub GetTagsCallBack(ByVal asr As System.IAsyncResult)
        Dim rpcar = CType(asr, XmlRpcAsyncResult)
        Dim proxy = CType(rpcar.ClientProtocol, ISearch)
        ' This cast sits outside the Try. If the state is not the Tuple built in GetTagsAsync, it
        ' throws here and no GetTagsCompleted is raised.
        Dim data = CType(rpcar.AsyncState, Tuple(Of Integer, TagType, Object))

        Try
            ' EndGetTags rethrows whatever ended the request, including server faults, so they
            ' reach the Catch below.
            Dim result = proxy.EndGetTags(asr)

            ' Needs an AutoMapper map from an array of XmlRpcStruct to IEnumerable(Of Tag).
            Dim tags = Mapper.Map(Of XmlRpcStruct(), IEnumerable(Of Tag))(result)

            ' The key parts must be the same values, in the same order, as in GetTagsAsync
            ' (Authentication, languageId, tagType). Otherwise a later call will never hit this
            ' entry.
            SetResultInCache("GetTags", tags, Authentication, data.Item1, data.Item2)

            'OnComplete
            OnGetTagsCompleted(New GetTagsCompletedEventArgs() With {.Error = Nothing, .Result = True, .Tags = tags, .UserState = data.Item3})

        Catch ex As Exception
            ' data is assigned before the Try, so both branches can return the caller's userState
            ' as Item3.
            If TypeOf ex Is XmlRpcFaultException Then
                Dim faultEx = CType(ex, XmlRpcFaultException)
                OnGetTagsCompleted(New GetTagsCompletedEventArgs With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(faultEx), .Result = False, .UserState = data.Item3})

            Else
                ' Non-fault exceptions are reported through GetTagsCompleted with their message.
                OnGetTagsCompleted(New GetTagsCompletedEventArgs With {.Error = New [Error] With {.Code = "", .Message = ex.Message}, .Result = False, .UserState = data.Item3})
            End If
        End Try
    End Sub

    Public Event GetTagsCompleted As IPartnerService.GetTagsCompletedEventHandler Implements IPartnerService.GetTagsCompleted
    ''' <summary>
    ''' The event is raised on whichever thread calls this method, which may be the proxy's callback
    ''' thread. Handlers that touch a UI must marshal the work themselves.
    ''' </summary>
    Protected Sub OnGetTagsCompleted(ByVal getTagsCompletedEventArgs As GetTagsCompletedEventArgs)
        RaiseEvent GetTagsCompleted(Me, getTagsCompletedEventArgs)
    End Sub

#End Region

#Region "GetGalleries"

    ''' <summary>
    ''' Blocking variant of GetGalleriesAsync.
    ''' </summary>
    Public Function GetGalleries(ByVal languageId As Integer) As IEnumerable(Of Gallery) Implements IPartnerService.GetGalleries
        Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")

        Dim gallery As IEnumerable(Of Gallery) = Nothing

        Try
            ' The lambda delays the proxy call until ExecuteQuery runs it. "GetGalleries" with
            ' Authentication and languageId matches the key used by the async path.
            gallery = ExecuteQuery(Of IEnumerable(Of Gallery))("GetGalleries", Function() SearchProxy.GetGalleries(Authentication, languageId), Authentication, languageId)

        Catch ex As Exception
            ' If ManageException returns without throwing, gallery is still Nothing and that is
            ' what the caller gets.
            ManageException(ex)
        End Try

        Return gallery
    End Function

    Public Sub GetGalleriesAsync(ByVal languageId As Integer, ByVal userState As Object) Implements IPartnerService.GetGalleriesAsync
        Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")

        Try
            Dim gallery = GetResultFromCache(Of IEnumerable(Of Gallery))("GetGalleries", Authentication, languageId)

            ' On a miss the Tuple holds languageId and userState, which GetGalleriesCallBack reads
            ' back as Item1 and Item2.
            If gallery Is Nothing Then
                'Nu le am in cache, apelez functia
                SearchProxy.BeginGetGalleries(Authentication, languageId, AddressOf GetGalleriesCallBack, New Tuple(Of Integer, Object)(languageId, userState))

            Else
                ' Avem cache, apelez OnComplete

                OnGetGalleriesCompleted(New GetGalleriesCompletedEventArgs() With {.Error = Nothing, .Result = True, .Galleries = gallery, .UserState = userState})
            End If

        Catch ex As Exception
            If TypeOf ex Is XmlRpcFaultException Then
                Dim faultEx = CType(ex, XmlRpcFaultException)
                OnGetGalleriesCompleted(New GetGalleriesCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(faultEx), .Result = False, .UserState = userState})

            Else
                ' Only faults become an event here; any other exception escapes to the caller of
                ' GetGalleriesAsync.
                Throw
            End If
        End Try
    End Sub

    Private Sub GetGalleriesCallBack(ByVal asr As System.IAsyncResult)
        Dim rpcar = CType(asr, XmlRpcAsyncResult)
        Dim proxy = CType(rpcar.ClientProtocol, ISearch)
        ' Must match the Tuple(Of Integer, Object) built in GetGalleriesAsync.
        Dim data = CType(rpcar.AsyncState, Tuple(Of Integer, Object))

        Try
            Dim result = proxy.EndGetGalleries(asr)

            ' Same array-to-list mapping pattern as tags, but with a Gallery target map.
            Dim galleries = Mapper.Map(Of XmlRpcStruct(), IEnumerable(Of Gallery))(result)

            ' The entry is stored under Authentication and languageId, so a following
            ' GetGalleriesAsync with the same language is served from the cache.
            SetResultInCache("GetGalleries", galleries, Authentication, data.Item1)

            'OnComplete
            OnGetGalleriesCompleted(New GetGalleriesCompletedEventArgs() With {.Error = Nothing, .Result = True, .Galleries = galleries, .UserState = data.Item2})

        Catch ex As Exception
            If TypeOf ex Is XmlRpcFaultException Then
                Dim faultEx = CType(ex, XmlRpcFaultException)
                OnGetGalleriesCompleted(New GetGalleriesCompletedEventArgs With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(faultEx), .Result = False, .UserState = data.Item2})

            Else
                ' Non-fault failures, such as a mapping error, get an empty code and the exception
                ' message.
                OnGetGalleriesCompleted(New GetGalleriesCompletedEventArgs With {.Error = New [Error] With {.Code = "", .Message = ex.Message}, .Result = False, .UserState = data.Item2})
            End If
        End Try
    End Sub

    Public Event GetGalleriesCompleted As IPartnerService.GetGalleriesCompletedEventHandler Implements IPartnerService.GetGalleriesCompleted
    Protected Sub OnGetGalleriesCompleted(ByVal e As GetGalleriesCompletedEventArgs)
        RaiseEvent GetGalleriesCompleted(Me, e)
    End Sub

#End Region

#Region "GetColors"

    ''' <summary>
    ''' A missing parent is treated as 0. So GetColors() and GetColors(0) send the same request and
    ''' use the same key ("GetColors", Authentication, 0).
    ''' </summary>
    Public Function GetColors(Optional ByVal idColorParent As Integer? = Nothing) As IEnumerable(Of Color) Implements IPartnerService.GetColors
        ' Allows Nothing or any value of 0 or more; for example, -1 fails the contract.
        Contract.Requires(Of ArgumentException)(Not idColorParent.HasValue OrElse idColorParent.Value >= 0, "Id Color Parent must be grater then zero!")
        Dim color As IEnumerable(Of Color) = Nothing

        Try
            Dim colorParentId = If(idColorParent.HasValue, idColorParent.Value, 0)

            ' The server wraps the list in a struct under the "colors" member. It is pulled out
            ' and cast to XmlRpcStruct before ExecuteQuery maps it.
            color = ExecuteQuery(Of IEnumerable(Of Color))("GetColors", Function() CType(SearchProxy.GetColors(Authentication, colorParentId)("colors"), XmlRpcStruct), Authentication, colorParentId)

        Catch ex As Exception
            ManageException(ex)
        End Try

        Return color
    End Function

    ''' <summary>
    ''' Async form with an explicit parent id; the key is ("GetColors", Authentication,
    ''' idColorParent).
    ''' </summary>
    Public Sub GetColorsAsync(ByVal idColorParent As Integer, ByVal userState As Object) Implements IPartnerService.GetColorsAsync
        Contract.Requires(Of ArgumentException)(idColorParent >= 0, "Id Color Parent must be grater then zero!")

        Try
            Dim colors = GetResultFromCache(Of IEnumerable(Of Color))("GetColors", Authentication, idColorParent)

            If colors Is Nothing Then
                ' GetColorsCallBack reads idColorParent and userState back as Item1 and Item2.
                SearchProxy.BeginGetColors(Authentication, idColorParent, AddressOf GetColorsCallBack, New Tuple(Of Integer, Object)(idColorParent, userState))

            Else
                OnGetColorsCompleted(New GetColorsCompletedEventArgs() With {.Error = Nothing, .Result = True, .Colors = colors, .UserState = userState})
            End If

        Catch ex As Exception
            If TypeOf ex Is XmlRpcFaultException Then
                Dim faultEx = CType(ex, XmlRpcFaultException)
                OnGetColorsCompleted(New GetColorsCompletedEventArgs With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(faultEx), .Result = False, .UserState = userState})

            Else
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same as GetColorsAsync(0, userState): the same cache key, request and callback, with the
    ''' parent fixed at 0.
    ''' </summary>
    Public Sub GetColorsAsync(ByVal userState As Object) Implements IPartnerService.GetColorsAsync
        Try
            Dim colors = GetResultFromCache(Of IEnumerable(Of Color))("GetColors", Authentication, 0)

            If colors Is Nothing Then
                'Nu le am in cache, apelez functia
                SearchProxy.BeginGetColors(Authentication, 0, AddressOf GetColorsCallBack, New Tuple(Of Integer, Object)(0, userState))

            Else
                ' Avem cache, apelez OnComplete
                OnGetColorsCompleted(New GetColorsCompletedEventArgs() With {.Error = Nothing, .Result = True, .Colors = colors, .UserState = userState})
            End If

        Catch ex As Exception
            If TypeOf ex Is XmlRpcFaultException Then
                Dim faultEx = CType(ex, XmlRpcFaultException)
                OnGetColorsCompleted(New GetColorsCompletedEventArgs With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(faultEx), .Result = False, .UserState = userState})

            Else
                Throw
            End If
        End Try
    End Sub

    Private Sub GetColorsCallBack(ByVal asr As System.IAsyncResult)
        Dim rpcar = CType(asr, XmlRpcAsyncResult)
        Dim proxy = CType(rpcar.ClientProtocol, ISearch)
        ' Both GetColorsAsync overloads build this Tuple shape, so one callback serves them both.
        Dim data = CType(rpcar.AsyncState, Tuple(Of Integer, Object))

        Try
            Dim result = proxy.EndGetColors(asr)

            ' A reply without the "colors" member is treated as malformed rather than as an empty
            ' list.
            If result.ContainsKey("colors") Then
                ' Unlike tags and galleries, the source here is one XmlRpcStruct, not an array, so
                ' a separate AutoMapper map is needed.
                Dim colors = Mapper.Map(Of XmlRpcStruct, IEnumerable(Of Color))(CType(result("colors"), XmlRpcStruct))

                'OnComplete
                OnGetColorsCompleted(New GetColorsCompletedEventArgs() With {.Error = Nothing, .Result = True, .Colors = colors, .UserState = data.Item2})
            Else
                ' This is not an XmlRpcFaultException, so the catch below reports it with its
                ' message and an empty code.
                Throw New TelrolinException("Incorrect Xml-Rpc format from server!")
            End If

        Catch ex As Exception
            If TypeOf ex Is XmlRpcFaultException Then
                Dim faultEx = CType(ex, XmlRpcFaultException)
                OnGetColorsCompleted(New GetColorsCompletedEventArgs With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(faultEx), .Result = False, .UserState = data.Item2})

            Else
                ' The malformed-reply case arrives here with the message "Incorrect Xml-Rpc format
                ' from server!".
                OnGetColorsCompleted(New GetColorsCompletedEventArgs With {.Error = New [Error] With {.Code = "", .Message = ex.Message}, .Result = False, .UserState = data.Item2})
            End If
        End Try
    End Sub

    Public Event GetColorsCompleted As IPartnerService.GetColorsCompletedEventHandler Implements IPartnerService.GetColorsCompleted
    Protected Sub OnGetColorsCompleted(ByVal e As GetColorsCompletedEventArgs)
        RaiseEvent GetColorsCompleted(Me, e)
    End Sub

#End Region

#Region "GetCountries"

    ''' <summary>
    ''' Blocking lookup of countries; the key is "GetCountries" with Authentication and languageId.
    ''' </summary>
    Public Function GetCountries(ByVal languageId As Integer) As IEnumerable(Of Country) Implements IPartnerService.GetCountries
        Contract.Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
        Dim countries As IEnumerable(Of Country) = Nothing

        Try
            countries = ExecuteQuery(Of IEnumerable(Of Country))("GetCountries", Function() SearchProxy.GetCountries(Authentication, languageId), Authentication, languageId)

        Catch ex As Exception
            ' When ManageException returns, countries stays Nothing.
            ManageException(ex)
        End Try

        Return countries
    End Function

    Public Sub GetCountriesAsync(ByVal languageId As Integer, ByVal userState As Object) Implements IPartnerService.GetCountriesAsync
        Contract.Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")

        Try
            Dim countries = GetResultFromCache(Of IEnumerable(Of Country))("GetCountries", Authentication, languageId)

            ' On a miss the Tuple passes languageId and userState to GetCountriesCallBack, in the
            ' same shape as the galleries path.
            If countries Is Nothing Then
                'Nu le am in cache, apelez functia
                SearchProxy.BeginGetCountries(Authentication, languageId, AddressOf GetCountriesCallBack, New Tuple(Of Integer, Object)(languageId, userState))

            Else
                ' Avem cache, apelez OnComplete
                OnGetCountriesCompleted(New GetCountriesCompletedEventArgs() With {.Error = Nothing, .Result = True, .Countries = countries, .UserState = userState})
            End If

        Catch ex As Exception
            If TypeOf ex Is XmlRpcFaultException Then
                Dim faultEx = CType(ex, XmlRpcFaultException)
                OnGetCountriesCompleted(New GetCountriesCompletedEventArgs With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(faultEx), .Result = False, .UserState = userState})

            Else
                ' As in the other async starters, only XML-RPC faults are turned into a completed
                ' event.
                Throw
            End If
        End Try
    End Sub

#End Region
End Class
End Namespace
