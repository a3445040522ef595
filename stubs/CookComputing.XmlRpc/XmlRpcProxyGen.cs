// Stand-in for XML-RPC.NET (CookComputing.XmlRpc): a proxy for an interface whose methods carry
// XmlRpcMethod / XmlRpcBegin / XmlRpcEnd attributes, posting each call to Url.
using System;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Threading;

namespace CookComputing.XmlRpc
{
    public static class XmlRpcProxyGen
    {
        public static T Create<T>()
        {
            return (T)new XmlRpcRealProxy(typeof(T)).GetTransparentProxy();
        }
    }

    class XmlRpcRealProxy : RealProxy, IRemotingTypeInfo
    {
        readonly Type type;
        string url;
        readonly CookieContainer cookies = new CookieContainer();

        public XmlRpcRealProxy(Type type) : base(type)
        {
            this.type = type;
            var attr = new[] { type }.Concat(type.GetInterfaces())
                .Select(t => t.GetCustomAttribute<XmlRpcUrlAttribute>()).FirstOrDefault(a => a != null);
            url = attr?.Uri;
        }

        public string TypeName { get => type.FullName; set { } }

        public bool CanCastTo(Type fromType, object o)
        {
            return fromType.IsAssignableFrom(type) || fromType == typeof(IXmlRpcProxy);
        }

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            var method = (MethodInfo)call.MethodBase;
            try
            {
                return new ReturnMessage(Dispatch(method, call.Args), null, 0, call.LogicalCallContext, call);
            }
            catch (Exception ex)
            {
                return new ReturnMessage(ex, call);
            }
        }

        object Dispatch(MethodInfo method, object[] args)
        {
            switch (method.Name)
            {
                // Of the IXmlRpcProxy members, only Url and CookieContainer are matched by name
                // here; others that XML-RPC.NET supports on its proxies, such as Timeout,
                // UserAgent or Credentials, go on to the attribute checks below and end in
                // NotSupportedException when none applies.
                case "get_Url": return url;
                case "set_Url": url = (string)args[0]; return null;
                case "get_CookieContainer": return cookies;
                case "ToString": return type.FullName;
                case "GetHashCode": return GetHashCode();
                case "Equals": return ReferenceEquals(args[0], GetTransparentProxy());
            }
            var sync = method.GetCustomAttribute<XmlRpcMethodAttribute>();
            if (sync != null)
                return XmlRpcClient.Convert(XmlRpcClient.Call(url, cookies, sync.Method, args), method.ReturnType);
            var begin = method.GetCustomAttribute<XmlRpcBeginAttribute>();
            if (begin != null)
            {
                // The arguments before the callback are sent; the callback and state are kept here.
                int cb = Array.FindIndex(method.GetParameters(), p => p.ParameterType == typeof(AsyncCallback));
                var sent = args.Take(cb).ToArray();
                var callback = (AsyncCallback)args[cb];
                var result = new XmlRpcAsyncResult(GetTransparentProxy(), cb + 1 < args.Length ? args[cb + 1] : null);
                ThreadPool.QueueUserWorkItem(_ =>
                {
                    try { result.Complete(XmlRpcClient.Call(url, cookies, begin.Method, sent), null); }
                    catch (Exception ex) { result.Complete(null, ex); }
                    callback?.Invoke(result);
                });
                return result;
            }
            if (method.GetCustomAttribute<XmlRpcEndAttribute>() != null)
            {
                var result = (XmlRpcAsyncResult)args[0];
                result.AsyncWaitHandle.WaitOne();
                if (result.Error != null) throw result.Error;
                return XmlRpcClient.Convert(result.Result, method.ReturnType);
            }
            throw new NotSupportedException(method.Name + " has no XML-RPC attribute");
        }
    }
}
