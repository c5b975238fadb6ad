/*
 * Turns a JSON response body into rows of named values, or into one value picked by a JSONPath.
 * Text is first cut to begin at the first '[' or '{', then deserialized into a token tree. A
 * top-level array gives one row per element. A top-level object gives one row per token matched by
 * the root path, or a single row when the root path is empty. Each column's value comes from
 * running that column's JSONPath against the row's token, and a path that matches nothing yields
 * null.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;

namespace GarbeNix.Common.Rest.Unpackers
{
    /// <summary>
    /// Handles JSON using the Newtonsoft.Json library
    /// </summary>
    public class JsonUnpacker : IUnpacker
    {
        /// <summary>
        /// Root element is an array outside of the queried element
        /// a complex object
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue")]
        public enum RootTypeEnum
        {
            Object = 1,
            Array = 2
        }

        /// <summary>
        /// Converts a packaged JSON string into a simple .NET dictionary
        /// </summary>
        /// <param name="packedData">Packed JSON</param>
        /// <param name="queries">Collection of dictionary items mapped to a JSONPath query</param>
        /// <param name="rootElement">JSON row selector path (JSONPath)</param>
        /// <returns>a useful .NET dictionary</returns>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        public static IList<Dictionary<string, object>> UnpackData(JObject packedData, Dictionary<string, string> queries, String rootElement)
        {
            // Static entry for an already parsed object; it takes the same root-path branch as the
            // string overload does for objects.
            return ParseObject(packedData, queries, rootElement);
        }

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        public static IList<Dictionary<string, object>> UnpackData(JArray packedData, Dictionary<string, string> queries)
        {
            return ParseArray(packedData, queries);
        }

        [SuppressMessage("Microsoft.Naming", "CA1725:ParameterNamesShouldMatchBaseDeclaration", MessageId = "0#")]
        [SuppressMessage("Microsoft.Naming", "CA1725:ParameterNamesShouldMatchBaseDeclaration", MessageId = "1#")]
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        public object GetSingleValue(string packedData, string tokenPath)
        {
            if (string.IsNullOrEmpty(packedData))
            {
                throw new ArgumentNullException("packedData");
            }

            if (string.IsNullOrEmpty(tokenPath))
            {
                throw new ArgumentNullException("tokenPath");
            }

            // Both readers are declared outside the try so the finally block can close whichever
            // of them was created before a failure.
            StringReader stringReader = null;
            JsonTextReader reader = null;

            try
            {
                stringReader = new StringReader(CleanByteOrderMark(packedData));
                reader = new JsonTextReader(stringReader);

                var serializer = new JsonSerializer();

                var jToken = serializer.Deserialize(reader) as JToken;
                // A missing path gives a null token rather than an exception, so the caller
                // receives null; for example, a cursor path absent on the last page comes back as
                // null.
                var token = jToken?.SelectToken(tokenPath);

                return token?.ToObject<object>();
            }
            finally
            {
                if (stringReader != null)
                {
                    stringReader.Close();
                }

                reader?.Close();
            }
        }

        /// <summary>
        /// Converts a packed string into a collection of useful dictionaries
        /// </summary>
        /// <param name="queries">Collection of dictionary items mapped to a JSONPath query</param>
        /// <param name="rootElement">JSON row selector path (JSONPath)</param>
        /// <param name="packedData">Packed JSON</param>
        /// <returns>a .NET generic dictionary</returns>
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        public IList<Dictionary<string, object>> UnpackData(Dictionary<string, string> queries, String rootElement, String packedData)
        {
            // Only the response text is checked here; a null or empty root element is valid and
            // selects the single-row object case.
            if (string.IsNullOrEmpty(packedData))
            {
                throw new ArgumentNullException("packedData");
            }

            StringReader stringReader = null;
            JsonTextReader reader = null;

            try
            {
                stringReader = new StringReader(CleanByteOrderMark(packedData));
                reader = new JsonTextReader(stringReader);

                var serializer = new JsonSerializer();
                var deserialized = serializer.Deserialize(reader);

                // Anything that is not a JObject is cast to JArray, so the top-level value must be
                // an object or an array.
                return deserialized.GetType() != typeof(JObject) ? ParseArray((JArray)deserialized, queries) : ParseObject((JObject)deserialized, queries, rootElement);
            }
            finally
            {
                if (stringReader != null)
                {
                    stringReader.Close();
                }

                reader?.Close();
            }
        }

        private static IList<Dictionary<string, object>> ParseArray(JArray array, Dictionary<String, String> queries)
        {
            List<Dictionary<String, object>> packedData = new List<Dictionary<string, object>>();

            // Each array element becomes one row whatever its shape, and rows keep the array's
            // order.
            foreach (var jToken in array)
            {
                Dictionary<string, object> items = new Dictionary<string, object>();

                foreach (var query in queries)
                {
                    // The key is added even when the path matches nothing, so every row holds
                    // every column, with null for the missing ones.
                    object value = jToken.SelectToken(query.Value)?.ToObject<object>();
                    items.Add(query.Key, value);
                }

                packedData.Add(items);
            }

            return packedData;
        }

        [SuppressMessage("Microsoft.Usage", "CA2201:DoNotRaiseReservedExceptionTypes")]
        private static IList<Dictionary<String, object>> ParseComplexObject(JObject jsonObject, Dictionary<String, String> queries, string rootElement)
        {
            List<Dictionary<String, object>> packedData = new List<Dictionary<string, object>>();
            var root = jsonObject.SelectTokens(rootElement);

            if (root == null)
            {
                return packedData;
            }

            // Only return the singular found array
            var elements = root.ToList();
            // When the root path resolves to exactly one token and that token is an array, its
            // elements become the rows. For example, "$.items" holding an array of three objects
            // gives three rows, not one row for the array itself.
            if (elements.Count() == 1 && (elements.First() as JArray) != null)
            {
                return ParseArray((JArray)elements.First(), queries).ToList();
            }

            // Otherwise each matched token is a row, so a wildcard root path that matches five
            // objects gives five rows.
            foreach (var element in elements)
            {
                Dictionary<String, object> items = new Dictionary<string, object>();

                foreach (var query in queries)
                {
                    try
                    {
                        var value = element.SelectToken(query.Value)?.ToObject<object>();

                        items.Add(query.Key, value);
                    }
                    catch (Exception ex)
                    {
                        // The message names the failing token path; the new exception carries only
                        // the inner message text.
                        throw new Exception(string.Format(CultureInfo.InvariantCulture, "Could not get value for token '{0}'. Error was '{1}'", query.Value, ex.Message));
                    }
                }

                packedData.Add(items);
            }

            return packedData;
        }

        private static IList<Dictionary<String, object>> ParseObject(JObject jsonObject, Dictionary<String, String> queries, String rootElement)
        {
            // A null or empty root path means the whole object is treated as one record.
            return !string.IsNullOrEmpty(rootElement) ? ParseComplexObject(jsonObject, queries, rootElement) : ParseSimpleObject(jsonObject, queries);
        }

        private static IList<Dictionary<string, object>> ParseSimpleObject(JObject jsonObject, Dictionary<string, string> queries)
        {
            List<Dictionary<String, object>> packedData = new List<Dictionary<string, object>>();

            // The query keys come from a dictionary, so they are unique and ToDictionary cannot
            // meet a duplicate here.
            Dictionary<string, object> items = queries.ToDictionary(query => query.Key, query => jsonObject.SelectToken(query.Value)?.ToObject<object>());
            packedData.Add(items);

            return packedData;
        }

        private static string CleanByteOrderMark(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return value;
            }

            const string lookForArray = "[{";
            // Finds the first '[' or '{'; for "ab{...}" the index is 2, and the two leading
            // characters are dropped.
            var indexStartJson = value.IndexOfAny(lookForArray.ToCharArray());

            // An index of 0 means the text already starts with JSON, and -1 means neither bracket
            // was found; in both cases the text is passed on unchanged.
            if (indexStartJson > 0)
            {
                value = value.Substring(indexStartJson, value.Length - indexStartJson);
            }

            return value;
        }
    }
}
