// Stand-in for XML-RPC.NET (CookComputing.XmlRpc): the XML-RPC wire format, written for the
// members this library calls: the request is serialised, POSTed and the reply parsed.
using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Xml;

namespace CookComputing.XmlRpc
{
    static class XmlRpcClient
    {
        const string DateFormat = "yyyyMMdd'T'HH':'mm':'ss";

        public static object Call(string url, CookieContainer cookies, string method, object[] args)
        {
            var sb = new StringBuilder("<?xml version=\"1.0\"?><methodCall><methodName>");
            sb.Append(SecurityElement(method)).Append("</methodName><params>");
            foreach (var arg in args)
            {
                sb.Append("<param>");
                WriteValue(sb, arg);
                sb.Append("</param>");
            }
            sb.Append("</params></methodCall>");
            var body = Encoding.UTF8.GetBytes(sb.ToString());

            var request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = "POST";
            request.ContentType = "text/xml";
            // Only the method, content type, cookie container and length are set on the request,
            // so timeout, user agent and credentials keep the HttpWebRequest defaults in this
            // stub, whereas XML-RPC.NET copies those from the proxy's settings onto each request.
            request.CookieContainer = cookies;
            request.ContentLength = body.Length;
            using (var stream = request.GetRequestStream())
                stream.Write(body, 0, body.Length);
            string reply;
            using (var response = (HttpWebResponse)request.GetResponse())
            using (var reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
                reply = reader.ReadToEnd();
            return ParseResponse(reply);
        }

        static string SecurityElement(string text) => System.Security.SecurityElement.Escape(text);

        static void WriteValue(StringBuilder sb, object value)
        {
            sb.Append("<value>");
            switch (value)
            {
                case null: sb.Append("<string></string>"); break;
                case string s: sb.Append("<string>").Append(SecurityElement(s)).Append("</string>"); break;
                case bool b: sb.Append("<boolean>").Append(b ? "1" : "0").Append("</boolean>"); break;
                case Enum e: sb.Append("<i4>").Append(System.Convert.ToInt32(e)).Append("</i4>"); break;
                case int _: case short _: case byte _: case long _:
                    sb.Append("<i4>").Append(System.Convert.ToInt32(value)).Append("</i4>"); break;
                case double _: case float _: case decimal _:
                    sb.Append("<double>").Append(System.Convert.ToDouble(value).ToString("R", CultureInfo.InvariantCulture)).Append("</double>"); break;
                case DateTime d: sb.Append("<dateTime.iso8601>").Append(d.ToString(DateFormat, CultureInfo.InvariantCulture)).Append("</dateTime.iso8601>"); break;
                case byte[] bytes: sb.Append("<base64>").Append(System.Convert.ToBase64String(bytes)).Append("</base64>"); break;
                case IDictionary dict:
                    sb.Append("<struct>");
                    foreach (DictionaryEntry entry in dict)
                        WriteMember(sb, entry.Key.ToString(), entry.Value);
                    sb.Append("</struct>");
                    break;
                case IEnumerable list:
                    sb.Append("<array><data>");
                    foreach (var item in list) WriteValue(sb, item);
                    sb.Append("</data></array>");
                    break;
                default: WriteObject(sb, value); break;
            }
            sb.Append("</value>");
        }

        static void WriteMember(StringBuilder sb, string name, object value)
        {
            sb.Append("<member><name>").Append(SecurityElement(name)).Append("</name>");
            WriteValue(sb, value);
            sb.Append("</member>");
        }

        // A struct from the public properties and fields, named by XmlRpcMember; a member left as
        // null is dropped under MappingAction.Ignore and refused under MappingAction.Error.
        static void WriteObject(StringBuilder sb, object value)
        {
            var type = value.GetType();
            var classAction = type.GetCustomAttribute<XmlRpcMissingMappingAttribute>()?.Action ?? MappingAction.Error;
            sb.Append("<struct>");
            var members = type.GetProperties(BindingFlags.Public | BindingFlags.Instance).Cast<MemberInfo>()
                .Concat(type.GetFields(BindingFlags.Public | BindingFlags.Instance));
            foreach (var member in members)
            {
                var memberValue = member is PropertyInfo p ? p.GetValue(value) : ((FieldInfo)member).GetValue(value);
                var name = member.GetCustomAttribute<XmlRpcMemberAttribute>()?.Member ?? member.Name;
                if (memberValue == null)
                {
                    var action = member.GetCustomAttribute<XmlRpcMissingMappingAttribute>()?.Action ?? classAction;
                    if (action == MappingAction.Error)
                        throw new XmlRpcMappingSerializeException("Member " + member.Name + " of " + type.Name + " is null");
                    continue;
                }
                WriteMember(sb, name, memberValue);
            }
            sb.Append("</struct>");
        }

        static object ParseResponse(string reply)
        {
            XmlNode root;
            try
            {
                var doc = new XmlDocument();
                doc.LoadXml(reply);
                root = doc.SelectSingleNode("/methodResponse");
                if (root == null) throw new XmlException("no methodResponse element");
            }
            catch (XmlException ex)
            {
                throw new XmlRpcIllFormedXmlException("Response from server does not contain valid XML.", ex);
            }
            var fault = root.SelectSingleNode("fault/value");
            if (fault != null)
            {
                var faultStruct = ParseValue(fault) as XmlRpcStruct;
                if (faultStruct == null) throw new XmlRpcIllFormedXmlException("Fault is not a struct.");
                throw new XmlRpcFaultException(System.Convert.ToInt32(faultStruct["faultCode"]), faultStruct["faultString"] as string);
            }
            var value = root.SelectSingleNode("params/param/value");
            if (value == null) throw new XmlRpcIllFormedXmlException("Response contains no value.");
            return ParseValue(value);
        }

        static object ParseValue(XmlNode value)
        {
            var typed = value.ChildNodes.OfType<XmlElement>().FirstOrDefault();
            if (typed == null) return value.InnerText;
            var text = typed.InnerText;
            switch (typed.Name)
            {
                case "i4": case "int": return int.Parse(text.Trim(), CultureInfo.InvariantCulture);
                case "i8": return long.Parse(text.Trim(), CultureInfo.InvariantCulture);
                case "boolean": return text.Trim() == "1";
                case "string": return text;
                case "double": return double.Parse(text.Trim(), CultureInfo.InvariantCulture);
                case "dateTime.iso8601":
                    return DateTime.ParseExact(text.Trim(), new[] { DateFormat, "yyyy-MM-dd'T'HH':'mm':'ss" }, CultureInfo.InvariantCulture, DateTimeStyles.None);
                case "base64": return System.Convert.FromBase64String(text.Trim());
                case "nil": return null;
                case "struct":
                    var result = new XmlRpcStruct();
                    foreach (XmlNode member in typed.SelectNodes("member"))
                        result[member.SelectSingleNode("name").InnerText] = ParseValue(member.SelectSingleNode("value"));
                    return result;
                case "array":
                    var items = typed.SelectNodes("data/value").Cast<XmlNode>().Select(ParseValue).ToArray();
                    if (items.Length > 0 && items.All(i => i is XmlRpcStruct))
                        return items.Cast<XmlRpcStruct>().ToArray();
                    return items;
                default: throw new XmlRpcIllFormedXmlException("Unknown XML-RPC type " + typed.Name);
            }
        }

        // The parsed value as the interface method declares it.
        public static object Convert(object value, Type type)
        {
            if (type == typeof(void)) return null;
            if (value == null || type.IsInstanceOfType(value)) return value;
            if (type.IsArray && value is object[] items)
            {
                var element = type.GetElementType();
                var array = Array.CreateInstance(element, items.Length);
                for (int i = 0; i < items.Length; i++) array.SetValue(Convert(items[i], element), i);
                return array;
            }
            return System.Convert.ChangeType(value, type, CultureInfo.InvariantCulture);
        }
    }
}
