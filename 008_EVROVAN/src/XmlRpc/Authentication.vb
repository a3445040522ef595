' Serializes an API key as the XML-RPC struct member api_key; Nothing is omitted.
Imports CookComputing.XmlRpc


Namespace XmlRpc


    <Serializable()> _
    <XmlRpcMissingMapping(MappingAction.Ignore)> _
    Public Class Authentication

        <XmlRpcMember("api_key")> _
        Public Property ApiKey As String

    End Class

End Namespace
