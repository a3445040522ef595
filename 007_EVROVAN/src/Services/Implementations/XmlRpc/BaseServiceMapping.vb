' Registers the AutoMapper maps that turn XML-RPC replies and faults into the application's entity
' and exception types. The maps live in the shared Mapper configuration, so DefineMapping must
' have run before any Mapper.Map call on these type pairs. The TelrolinData map calls Mapper.Map
' for every language entry, so it depends on the Language map being registered too.
Imports AutoMapper

Imports CookComputing.XmlRpc

Imports EVROVAN.Entities
Imports EVROVAN.Exceptions
Imports EVROVAN.Services.Implementations

Namespace Services.Implementations.XmlRpc

	Friend NotInheritable Class BaseServiceMapping

		Private Sub New()
		End Sub

		Friend Shared Sub DefineMapping()
            ' The numeric fault code becomes a string, and the fault itself is kept as
            ' InnerException so its details stay reachable.
            Mapper.CreateMap(Of XmlRpcFaultException, TelrolinException) _
                    .ForMember(Function(a) a.Code, Sub(aa) aa.MapFrom(Function(a2) a2.FaultCode.ToString())) _
                    .ForMember(Function(a) a.Message, Sub(aa) aa.MapFrom(Function(a2) a2.FaultString)) _
                    .ForMember(Function(a) a.InnerException, Sub(aa) aa.MapFrom(Function(a2) a2))

            ' A reply without "nb_media" yields -1, which keeps a missing count apart from a real
            ' count of zero.
            Mapper.CreateMap(Of XmlRpcStruct, TelrolinData) _
                .ForMember(Function(a) a.NumberOfMedia, Sub(aa) aa.MapFrom(Function(a2) If(CType(a2, Hashtable).ContainsKey("nb_media"), CInt(a2("nb_media")), -1))) _
                .ForMember(Function(a) a.Languages, Sub(aa) aa.ResolveUsing(Function(a2 As XmlRpcStruct) As object 
                                                                              ' Languages is Nothing when the key is absent, but
                                                                              ' an empty list when the "languages" struct exists
                                                                              ' with no entries.
                                                                              If CType(a2, Hashtable).ContainsKey("languages") Then
                                                                                  dim ret As List(Of Language) = new List(Of Language)()
                                                                                  dim lang As XmlRpcStruct = CType(a2("languages"), XmlRpcStruct)
                                                                                  ' Only the values are mapped and the keys are
                                                                                  ' dropped, so list order follows hashtable
                                                                                  ' enumeration.
                                                                                  For Each cle As Object In lang.Keys
                                                                                      ret.Add(Mapper.Map(Of XmlRpcStruct, Language)(CType(lang(cle), XmlRpcStruct))) 
                                                                                  Next
                                                                                  return ret
                                                                              Else
                                                                                  Return Nothing 
                                                                              End If
                                                                              End Function))

            Mapper.CreateMap(Of XmlRpcStruct, Language) _
                .ForMember(Function(a) a.Id, Sub(aa) aa.MapFrom(Function(a2) CInt(a2("id")))) _
                .ForMember(Function(a) a.Name, Sub(aa) aa.MapFrom(Function(a2) a2("name").ToString()))

            ' Same code and message as the TelrolinException map, but without an inner exception.
            Mapper.CreateMap(Of XmlRpcFaultException, [Error]) _
                   .ForMember(Function(a) a.Code, Sub(aa) aa.MapFrom(Function(a2) a2.FaultCode.ToString())) _
                   .ForMember(Function(a) a.[Message], Sub(aa) aa.MapFrom(Function(a2) a2.FaultString))
		End Sub
	End Class
End Namespace
