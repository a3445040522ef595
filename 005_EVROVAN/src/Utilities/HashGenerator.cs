using System;
using System.Diagnostics.Contracts;

namespace EVROVAN.Utilities
{
    /// <summary>
    ///   Hash Key Generator
    /// </summary>
    internal sealed class HashGenerator
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="HashGenerator"/> class.
        /// </summary>
        private HashGenerator()
        {
        }

        /// <summary>
        /// Generates the key.
        /// </summary>
        /// <param name="apikey">The apikey.</param>
        /// <param name="operationName">Name of the operation.</param>
        /// <param name="requestUrl">The request URL.</param>
        /// <param name="username">The username.</param>
        public static string GenerateKey(string apikey, string operationName, string requestUrl, string username = null)
        {
            Contract.Requires<ArgumentNullException>(!string.IsNullOrEmpty(apikey), "ApiKey must be not null");
            Contract.Requires<ArgumentNullException>(!string.IsNullOrEmpty(operationName), "operationName must be not null");
            Contract.Requires<ArgumentNullException>(!string.IsNullOrEmpty(requestUrl), "requestUrl must be not null");

            string key = null;
            if (string.IsNullOrEmpty(username))
            {
                key = string.Format("{0}_{1}_{2}", apikey, operationName, requestUrl.ToLower());
            }
            else
            {
                key = string.Format("{0}_{1}_{2}_{3}", apikey, operationName, requestUrl.ToLower(), username);
            }

            return key;
        }
    }
}
