using System;
using System.Collections.Generic;
using System.Linq;

namespace EVROVAN.Json
{
    public class JsonObject : Dictionary<string, object>
    {
        /// <summary>Get value from json response</summary>
        /// <typeparam name="T">Type of value to retrieve</typeparam>
        /// <param name="key">Key of the field</param>
        /// <param name="defaultValue">Value returned when the key is missing</param>
        /// <returns>Returns value of field identified by key</returns>
        public T GetValue<T>(string key, T defaultValue = default(T))
        {
            var ret = defaultValue;
            if (this.ContainsKey(key))
                ret = Microsoft.VisualBasic.CompilerServices.Conversions.ToGenericParameter<T>(this[key]);
            return ret;
        }

        /// <summary>
        /// Return if object contains one or name of keys
        /// </summary>
        /// <param name="keys">
        /// string or list of keys to check
        /// </param>
        /// <returns>True if one of the keys exists</returns>
        public Boolean ContainsOneOfKey(IEnumerable<String> keys)
        {
            return keys.Where(k => ContainsKey(k)).Any();
        }
    }
}
