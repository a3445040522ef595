/*
 * Supplies a network credential that carries the API key as its user name with a null password,
 * whatever the URI or authentication type. The type is marked obsolete as an error, so any
 * reference to it fails to compile.
 */
using System;
using System.Net;

namespace EVROVAN.Json
{
    /// <summary>Class to use Telrolin Api Key to authenticate WebRequest</summary>
    [Obsolete("", true)]
    public class TelrolinCredential : ICredentials
    {
        private string _ApiKey;

        public string ApiKey
        {
            get { return _ApiKey; }
            set { _ApiKey = value; }
        }

        public System.Net.NetworkCredential GetCredential(Uri uri, string authType)
        {
            NetworkCredential nc = new NetworkCredential();
            nc.UserName = this.ApiKey;
            nc.Password = null;
            return nc;
        }
        public TelrolinCredential()
        {
        }
    }
}
