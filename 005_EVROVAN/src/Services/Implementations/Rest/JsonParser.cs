/*
 * Parses JSON text into JsonObject dictionaries and lists of them by scanning characters while
 * counting brace, square-bracket and quote depth. The public entry points trim the input and hand
 * it to ExtractSingleJsonObject or ExtractArrayJsonObjects. These two call each other for nested
 * values, and both use ExtractInnerString to find where the first top-level object begins and
 * ends. Scalar values are stored as strings: quoted ones are unquoted and unescaped, while
 * numbers, true, false and null are kept as raw text.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.Contracts;
using EVROVAN.Json;
using EVROVAN.Services.Interfaces.Rest;

namespace EVROVAN.Services.Implementations.Rest
{
    internal class JsonParser : IJsonParser
    {
        public JsonParser()
        {
        }

        public IEnumerable<JsonObject> ParseIntoArrayObjects(string jsonString)
        {
            // Null or empty input breaks this precondition.
            Contract.Requires<ArgumentNullException>(!String.IsNullOrEmpty(jsonString), "jsonString must be not null");

            jsonString = jsonString.Trim();

            return ExtractArrayJsonObjects(jsonString);
        }

        public JsonObject ParseIntoSingleObject(string jsonString)
        {
            Contract.Requires<ArgumentNullException>(!String.IsNullOrEmpty(jsonString), "jsonString must be not null");

            jsonString = jsonString.Trim();


            return ExtractSingleJsonObject(jsonString);
        }


        /// <summary>
        /// Picks the parser from the first non-blank character. Text starting with neither '{' nor
        /// '[' returns null.
        /// </summary>
        public object Parse(string str)
        {
            object result = null;
            str = str.Trim();
            if (str.StartsWith("{"))
            {
                result = ExtractSingleJsonObject(str);
            }
            else if (str.StartsWith("["))
            {
                result = ExtractArrayJsonObjects(str);
            }

            return result;
        }

        /// <summary>
        /// Finds the first '{' that opens brace depth 1 and the '}' that brings it back to 0 while
        /// square-bracket depth is also 0. It returns the text between them and sets the two
        /// indices to the brace positions. For {"a":1},{…} it sets 0 and 6 and returns "a":1.
        /// Without such a pair, the whole string is returned with indices spanning it, which
        /// callers treat as reaching the end.
        /// </summary>
        private string ExtractInnerString(string outerString, ref int startIndex, ref int endIndex)
        {
            startIndex = -1;
            endIndex = -1;
            string result = null;
            int bracket = 0;
            int parenthesis = 0;
            int i = 0;
            for (i = 0; i < outerString.Length; i++)
            {
                var c = outerString[i];
                if (c == '[')
                    parenthesis++;
                else if (c == ']')
                    parenthesis--;
                else if (c == '{')
                {
                    bracket++;
                    if (bracket == 1)
                        startIndex = i;
                }
                else if (c == '}')
                {
                    bracket--;
                    if (bracket == 0 & parenthesis == 0)
                    {
                        endIndex = i;
                        break;
                    }
                }

            }
            if (startIndex != -1 & endIndex != -1 & startIndex < endIndex)
                result = outerString.Substring(startIndex + 1, endIndex - startIndex - 1);
            else
            {
                result = outerString;
                startIndex = 0;
                endIndex = outerString.Length - 1;
            }
            return result;

        }

        /// <summary>
        /// Splits one object's body into members. columnIndex holds the current member's first
        /// depth-0 ':', dqIdx where its key starts, bracket the combined {/[ depth, and doubleQuote
        /// whether the scan is inside a string. overLoadJsonObject marks that a member ends at i.
        /// </summary>
        private JsonObject ExtractSingleJsonObject(string str)
        {
            var jsonObject = new JsonObject();

            int sIdx = -1;
            int eIdx = -1;
            str = ExtractInnerString(str, ref sIdx, ref eIdx);
            int columnIndex = -1;
            int bracket = 0;
            // The first key starts at the opening brace index, which is 0 when the text begins
            // with '{'.
            int dqIdx = sIdx;
            int doubleQuote = 0;
            bool escaped = false;

            bool overLoadJsonObject = false;

            for (int i = 0; i < str.Length; i++)
            {
                #region Parsing
                char c = str[i];
                // The character after a backslash also takes this branch, which clears the flag
                // and keeps an escaped quote from toggling doubleQuote.
                if (escaped || (c == '\\' && doubleQuote == 1))
                {
                    // a backslash in a string escapes the next character
                    escaped = !escaped;
                    overLoadJsonObject = i == str.Length - 1;
                }
                else if (c == ':')
                {
                    // Only the first depth-0 colon counts, so later colons in the value are
                    // ignored.
                    if (bracket == 0 & columnIndex == -1)
                    {
                        columnIndex = i;
                    }
                }
                else if (c == '{' || c == '[')
                {
                    bracket++;
                }
                else if (c == '}' || c == ']')
                {
                    bracket--;
                    overLoadJsonObject = i == str.Length - 1;

                }
                else if (c == ',')
                {
                    // A comma ends a member only outside strings and at depth 0. The other
                    // branches just check for the final character, so the last member is closed
                    // there.
                    if (doubleQuote == 0)
                    {
                        overLoadJsonObject = bracket == 0;
                    }
                    else
                    {
                        overLoadJsonObject = i == str.Length - 1;
                    }
                }
                else if (c == '"')
                {
                    doubleQuote = (doubleQuote == 0) ? 1 : 0;
                    overLoadJsonObject = i == str.Length - 1;
                }
                else
                {
                    overLoadJsonObject = i == str.Length - 1;
                }
                #endregion

                // For the body "a":1,"b":"x", the colon at 3 and comma at 5 give key a and value
                // 1, and dqIdx moves to 6. The colon at 9 and the closing quote at 12, the last
                // index, then give key b and value "x".
                if (overLoadJsonObject && bracket == 0 && columnIndex != -1 && columnIndex < i)
                {
                    var key = str.Substring(dqIdx, columnIndex - dqIdx);
                    key = key.Replace("\"", "").Trim();

                    string value;
                    // At the final character the value runs through i. Otherwise i is the comma
                    // and is left out.
                    if (i == str.Length - 1)
                    {
                        value = str.Substring(columnIndex + 1, i - columnIndex);
                    }
                    else
                    {
                        value = str.Substring(columnIndex + 1, i - columnIndex - 1);
                    }
                    value = value.Trim();
                    dqIdx = i + 1;
                    columnIndex = -1;
                    // The value's first character picks its type: nested object, list of objects,
                    // unescaped string, or the raw trimmed text.
                    if (value.StartsWith("{"))
                    {
                        jsonObject.Add(key, ExtractSingleJsonObject(value));
                    }
                    else if (value.StartsWith("["))
                    {
                        jsonObject.Add(key, ExtractArrayJsonObjects(value));
                    }
                    else if (value.StartsWith("\""))
                    {
                        jsonObject.Add(key, System.Text.RegularExpressions.Regex.Unescape(value.Substring(1, value.Length - 2)));
                    }
                    else
                        jsonObject.Add(key, value);
                    overLoadJsonObject = false;

                }
            }
            return jsonObject;
        }


        /// <summary>
        /// Strips one outer '[' and ']', then peels objects off the front. Each pass cuts the first
        /// top-level {…} including its braces, parses it, and continues with the text after its
        /// closing brace. ExtractInnerString passes over the leading comma of that remainder. An
        /// empty body gives an empty list.
        /// </summary>
        private List<JsonObject> ExtractArrayJsonObjects(string propertyValue)
        {
            List<JsonObject> result = new List<JsonObject>();
            if (propertyValue.StartsWith("["))
            {
                propertyValue = propertyValue.Substring(1);
            }

            if (propertyValue.EndsWith("]"))
            {
                propertyValue = propertyValue.Substring(0, propertyValue.Length - 1);
            }

            propertyValue = propertyValue.Trim();


            if (!String.IsNullOrEmpty(propertyValue))
            {
                int endIndex = 0, startIndex = 0;
                bool hasMoreItems;
                do
                {
                    string inner = ExtractInnerString(propertyValue, ref startIndex, ref endIndex);
                    // Text with no object comes back whole from ExtractInnerString and is still
                    // parsed as one object.
                    if (!String.IsNullOrEmpty(inner))
                    {
                        result.Add(ExtractSingleJsonObject(propertyValue.Substring(startIndex, endIndex - startIndex + 1)));
                    }


                    // The loop stops once the closing brace, or the whole-string fallback, reaches
                    // the final character.
                    hasMoreItems = endIndex < propertyValue.Length - 1;
                    if (hasMoreItems)
                    {
                        propertyValue = propertyValue.Substring(endIndex + 1);
                    }
                }
                while (hasMoreItems);
            }


            return result;
        }
    }
}
