' Registers the AutoMapper maps that BaseService relies on when it calls Mapper.Map on XML-RPC
' faults and structs. DefineMapping must run before any such mapping call. It defines maps from a
' fault to TelrolinException, from a struct to TelrolinData, and from a struct to Language.
' TelrolinData uses the Language map for each nested language entry.
Imports AutoMapper
Imports EVROVAN.Entities
Imports EVROVAN.Exceptions
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.XmlRpc.Interfaces
Imports CookComputing.XmlRpc

Namespace Services.Implementations.XmlRpc
    ''' <summary>
    ''' The private constructor means the class is used only through its shared DefineMapping.
    ''' </summary>
    Friend NotInheritable Class BaseServiceMapping

        Private Sub New()

        End Sub

        Friend Shared Sub DefineMapping()
            ' InnerException is the fault object itself, and Code is the fault code as text; a
            ' FaultCode of 4 gives Code "4".
            Mapper.CreateMap(Of XmlRpcFaultException, TelrolinException) _
                .ForMember(Function(x) x.InnerException, Sub(y) y.MapFrom(Function(a) a)) _
                .ForMember(Function(x) x.Message, Sub(y) y.MapFrom(Function(a) a.FaultString)) _
                .ForMember(Function(x) x.Code, Sub(y) y.MapFrom(Function(a) a.FaultCode.ToString))

            Mapper.CreateMap(Of XmlRpcStruct, TelrolinData) _
                .ForMember(Function(x) x.Languages, Sub(y) y.ResolveUsing(Function(a)
                                                                              ' When "languages" is absent, the result is Nothing
                                                                              ' rather than an empty list.
                                                                              If a.ContainsKey("languages") Then
                                                                                  Dim result = New List(Of Language)
                                                                                  ' The value and each entry are cast with CType, so a
                                                                                  ' non-struct value throws InvalidCastException; the
                                                                                  ' entry keys themselves are discarded.
                                                                                  Dim rawLanguages = CType(a("languages"), XmlRpcStruct)
                                                                                  For Each key In rawLanguages.Keys
                                                                                      result.Add(Mapper.Map(Of XmlRpcStruct, Language)(CType(rawLanguages(key), XmlRpcStruct)))
                                                                                  Next
                                                                                  Return result
                                                                              Else
                                                                                  Return Nothing
                                                                              End If
                                                                          End Function)) _
                .ForMember(Function(x) x.NbMedia,
                           Sub(y) y.MapFrom(
                           Function(a) If(a.ContainsKey("nb_media"), CInt(a("nb_media")), -1)))

            ' Name and Id are read unconditionally, unlike the optional members of TelrolinData.
            Mapper.CreateMap(Of XmlRpcStruct, Language) _
                .ForMember(Function(x) x.Name, Sub(y) y.MapFrom(Function(a) a("name").ToString())) _
                .ForMember(Function(x) x.Id, Sub(y) y.MapFrom(Function(a) CInt(a("id"))))

            ' Registers the fault-to-exception pair a second time, configuring Message and Code
            ' but not InnerException.
            Mapper.CreateMap(Of XmlRpcFaultException, TelrolinException) _
                .ForMember(Function(x) x.Message, Sub(y) y.MapFrom(Function(a) a.FaultString)) _
                .ForMember(Function(x) x.Code, Sub(y) y.MapFrom(Function(a) a.FaultCode.ToString))
        End Sub
    End Class
End Namespace
