// Stand-in for XML-RPC.NET (CookComputing.XmlRpc): the types and attributes the library uses.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Runtime.Serialization;
using System.Threading;

namespace CookComputing.XmlRpc
{
    /// <summary>A struct's members by name, enumerated in the order they arrived.</summary>
    public class XmlRpcStruct : Hashtable
    {
        readonly ArrayList order = new ArrayList();

        public override object this[object key]
        {
            get => base[key];
            // The setter takes any key in this stub, whereas XML-RPC.NET's XmlRpcStruct throws
            // ArgumentException for a key that is not a string.
            set
            {
                if (!ContainsKey(key)) order.Add(key);
                base[key] = value;
            }
        }

        /// <summary>
        /// Add accepts any key and value in this stub; XML-RPC.NET's XmlRpcStruct throws
        /// ArgumentException when the key is not a string or the value's type cannot be mapped to
        /// an XML-RPC type.
        /// </summary>
        public override void Add(object key, object value)
        {
            base.Add(key, value);
            order.Add(key);
        }

        public override void Remove(object key)
        {
            base.Remove(key);
            order.Remove(key);
        }

        public override void Clear()
        {
            base.Clear();
            order.Clear();
        }

        public override ICollection Keys => ArrayList.ReadOnly(order);
        public override ICollection Values => order.Cast<object>().Select(k => base[k]).ToList();

        public override IDictionaryEnumerator GetEnumerator() =>
            new Enumerator(order.Cast<object>().Select(k => new DictionaryEntry(k, base[k])).ToList().GetEnumerator());

        class Enumerator : IDictionaryEnumerator
        {
            readonly IEnumerator<DictionaryEntry> inner;
            public Enumerator(IEnumerator<DictionaryEntry> inner) { this.inner = inner; }
            public DictionaryEntry Entry => inner.Current;
            public object Key => inner.Current.Key;
            public object Value => inner.Current.Value;
            public object Current => inner.Current;
            public bool MoveNext() => inner.MoveNext();
            public void Reset() => inner.Reset();
        }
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

    // Serializable: the proxy hands exceptions back through remoting messages, which copy them.
    [Serializable]
    public class XmlRpcFaultException : Exception
    {
        public XmlRpcFaultException(int faultCode, string faultString)
            : base("Server returned a fault exception: [" + faultCode + "] " + faultString)
        {
            FaultCode = faultCode;
            FaultString = faultString;
        }
        protected XmlRpcFaultException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            FaultCode = info.GetInt32("FaultCode");
            FaultString = info.GetString("FaultString");
        }
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("FaultCode", FaultCode);
            info.AddValue("FaultString", FaultString);
        }
        public int FaultCode { get; }
        public string FaultString { get; }
    }

    [Serializable]
    public class XmlRpcIllFormedXmlException : Exception
    {
        public XmlRpcIllFormedXmlException(string message, Exception inner = null) : base(message, inner) { }
        protected XmlRpcIllFormedXmlException(SerializationInfo info, StreamingContext context) : base(info, context) { }
    }

    [Serializable]
    public class XmlRpcMappingSerializeException : Exception
    {
        public XmlRpcMappingSerializeException(string message) : base(message) { }
        protected XmlRpcMappingSerializeException(SerializationInfo info, StreamingContext context) : base(info, context) { }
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
