// Stand-in for XML-RPC.NET (CookComputing.XmlRpc): the types and attributes the library uses.
using System;
using System.Collections;
using System.Net;
using System.Threading;

namespace CookComputing.XmlRpc
{
    [Serializable]
    public class XmlRpcStruct : Hashtable
    {
    }

    public enum MappingAction { Ignore, Error }

    [AttributeUsage(AttributeTargets.Interface | AttributeTargets.Class)]
    public class XmlRpcUrlAttribute : Attribute
    {
        public XmlRpcUrlAttribute(string uri) { Uri = uri; }
        public string Uri { get; }
    }

    [AttributeUsage(AttributeTargets.Method)]
    public class XmlRpcMethodAttribute : Attribute
    {
        public XmlRpcMethodAttribute(string method) { Method = method; }
        public string Method { get; }
    }

    [AttributeUsage(AttributeTargets.Method)]
    public class XmlRpcBeginAttribute : Attribute
    {
        public XmlRpcBeginAttribute(string method) { Method = method; }
        public string Method { get; }
    }

    [AttributeUsage(AttributeTargets.Method)]
    public class XmlRpcEndAttribute : Attribute
    {
        public XmlRpcEndAttribute(string method) { Method = method; }
        public string Method { get; }
    }

    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public class XmlRpcMemberAttribute : Attribute
    {
        public XmlRpcMemberAttribute(string member) { Member = member; }
        public string Member { get; }
    }

    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Struct | AttributeTargets.Property | AttributeTargets.Field)]
    public class XmlRpcMissingMappingAttribute : Attribute
    {
        public XmlRpcMissingMappingAttribute(MappingAction action) { Action = action; }
        public MappingAction Action { get; }
    }

    public interface IXmlRpcProxy
    {
        string Url { get; set; }
        CookieContainer CookieContainer { get; }
    }

    public class XmlRpcFaultException : Exception
    {
        public XmlRpcFaultException(int faultCode, string faultString)
            : base("Server returned a fault exception: [" + faultCode + "] " + faultString)
        {
            FaultCode = faultCode;
            FaultString = faultString;
        }
        public int FaultCode { get; }
        public string FaultString { get; }
    }

    public class XmlRpcIllFormedXmlException : Exception
    {
        public XmlRpcIllFormedXmlException(string message, Exception inner = null) : base(message, inner) { }
    }

    public class XmlRpcMappingSerializeException : Exception
    {
        public XmlRpcMappingSerializeException(string message) : base(message) { }
    }

    /// <summary>The call started by a Begin method; End waits for it and returns its result.</summary>
    public class XmlRpcAsyncResult : IAsyncResult
    {
        readonly ManualResetEvent done = new ManualResetEvent(false);
        internal object Result;
        internal Exception Error;

        internal XmlRpcAsyncResult(object clientProtocol, object state)
        {
            ClientProtocol = clientProtocol;
            AsyncState = state;
        }

        public object ClientProtocol { get; }
        public object AsyncState { get; }
        public WaitHandle AsyncWaitHandle => done;
        public bool CompletedSynchronously => false;
        public bool IsCompleted { get; private set; }

        internal void Complete(object result, Exception error)
        {
            Result = result;
            Error = error;
            IsCompleted = true;
            done.Set();
        }
    }
}
