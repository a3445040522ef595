' Registers AutoMapper maps that turn parsed JsonObject dictionaries into the service's exception,
' error, data and language types. DefineMapping must run before any Mapper.Map call that depends
' on these maps, because the maps are stored in AutoMapper's shared static configuration. A
' TelrolinData's "languages" entry is resolved as a JsonObject. The
' JsonObject-to-Language-sequence map then lets AutoMapper pass it to InlineGetLanguages, which
' maps each nested object through the Language map.
Imports EVROVAN.Entities
Imports EVROVAN.Exceptions
Imports EVROVAN.Json
Imports EVROVAN.Utilities
Imports AutoMapper

Namespace Services.Implementations.Rest
Friend NotInheritable Class BaseServiceMapping

#Region "Private Ctor"

    Private Sub New()
    End Sub

#End Region

    Friend Shared Sub DefineMapping()
        ' Code is copied as text and becomes "" when the key is absent. Message is looked up from
        ' that code, or falls back to the default message when there is no "code" key.
        Mapper.CreateMap(Of JsonObject, TelrolinException)().
            ForMember(Function(a) a.Code, Sub(o) o.ResolveUsing(Function(a) If(Not a.ContainsKey("code"), _
                                                                                  "", _
                                                                                  a("code").ToString()))).
            ForMember(Function(a) a.Message, Sub(o) o.ResolveUsing(Function(a) If(Not a.ContainsKey("code"), _
                                                                                  TelrolinErrorMessages.GetDefaultMessage(), _
                                                                                  TelrolinErrorMessages.GetMessageByErrorCode(a("code").ToString()))))


        'Error
        Mapper.CreateMap(Of JsonObject, [Error])().
            ForMember(Function(a) a.Code, Sub(o) o.ResolveUsing(Function(a) If(Not a.ContainsKey("code"), _
                                                                                  "", _
                                                                                  a("code").ToString()))).
            ForMember(Function(a) a.Message, Sub(o) o.ResolveUsing(Function(a) If(Not a.ContainsKey("code"), _
                                                                                  TelrolinErrorMessages.GetDefaultMessage(), _
                                                                                  TelrolinErrorMessages.GetMessageByErrorCode(a("code").ToString()))))

        'TelrolinData
        Mapper.CreateMap(Of JsonObject, TelrolinData)().
            ForMember(Function(a) a.NumberOfMedia, Sub(o) o.MapFrom(Function(a) a.GetValue(Of Integer)("nb_media", 0))).
            ForMember(Function(a) a.Languages, Sub(o) o.ResolveUsing(Function(a) a.GetValue(Of JsonObject)("languages", Nothing)))

        ' ConvertUsing replaces member-by-member mapping, so the whole sequence comes from
        ' InlineGetLanguages.
        Mapper.CreateMap(Of JsonObject, IEnumerable(Of Language))().ConvertUsing(Function(a) InlineGetLanguages(a))

        ' Missing keys give 0 for Id and Nothing for Name instead of failing.
        Mapper.CreateMap(Of JsonObject, Language)().
            ForMember(Function(a) a.Id, Sub(o) o.MapFrom(Function(a) a.GetValue(Of Integer)("id", 0))).
            ForMember(Function(a) a.Name, Sub(o) o.MapFrom(Function(a) a.GetValue(Of String)("name", Nothing)))
    End Sub

    ''' <summary>
    ''' Gets the "languages" object that the TelrolinData map resolved; returns Nothing, not an
    ''' empty sequence, when there is none.
    ''' </summary>
    Private Shared Function InlineGetLanguages(ByVal a As JsonObject) As IEnumerable(Of Language)

        Dim languagesObject As JsonObject = a

        If languagesObject IsNot Nothing Then

            ' OfType keeps only values that are themselves JsonObjects and silently skips the
            ' others. The query is deferred, so each Language is built only when the sequence is
            ' enumerated.
            Dim langs As IEnumerable(Of Language) = From languageObject As JsonObject In languagesObject.Values.OfType(Of JsonObject)()
                                                    Select Mapper.Map(Of JsonObject, Language)(languageObject)

            Return langs
        End If

        Return Nothing

    End Function

End Class
End Namespace
