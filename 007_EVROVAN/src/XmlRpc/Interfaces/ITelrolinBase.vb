Imports CookComputing.XmlRpc

Namespace XmlRpc.Interfaces
''' <summary>
''' Base of the XML-RPC interfaces: a proxy of each also exposes Url and CookieContainer.
''' </summary>
Public Interface ITelrolinBase
    Inherits IXmlRpcProxy
End Interface
End Namespace
