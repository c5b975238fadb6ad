/*
 * Turns JSON text, or Json.NET tokens that are already parsed, into a list of rows, where each row
 * maps every query key to the value its JSON path selects. The string entry point deserializes the
 * text into a token tree, then sends objects through ParseObject and arrays through ParseArray.
 * The static overloads enter the same routing without parsing any text. An object with a root path
 * is first narrowed to that path, and an array at either level yields one row per element.
 * GetSingleValue reads just one path from the whole document, and no state is kept between calls.
 */
namespace GarbeNix.Common.Rest
{
    using Newtonsoft.Json;
    using Newtonsoft.Json.Linq;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;

    public class JsonUnpacker : IUnpacker
    {
        /// <summary>
        /// Unpacks packed JSON data into keyed accessor
        /// </summary>
        /// <param name="queries">A mapping of key names and to JSON paths</param>
        /// <param name="rootElement">The key path used to find the root element!</param>
        /// <param name="packedData">Packed or serialized JSON</param>
        /// <returns>A list of dictionaries</returns>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        public IList<Dictionary<string, object>> UnpackData(Dictionary<string, string> queries, string rootElement, string packedData)
        {
            // Empty text is rejected the same way as null.
            if (string.IsNullOrEmpty(packedData))
            {
                throw new ArgumentNullException(nameof(packedData));
            }

            StringReader reader = null;
            JsonTextReader jsonReader = null;

            try
            {
                reader = new StringReader(packedData);
                jsonReader = new JsonTextReader(reader);
                // Without a target type the serializer builds Json.NET tokens, so a top-level
                // object arrives as a JObject and a top-level array as a JArray.
                object deserialized = new JsonSerializer().Deserialize(jsonReader);
                if (deserialized.GetType() == typeof(JObject))
                {
                    return ParseObject((JObject)deserialized, queries, rootElement); // Single object result or array ($)
                }

                // Anything that is not a JObject is taken to be an array, and a value of another
                // kind fails this cast with InvalidCastException.
                return ParseArray((JArray)deserialized, queries);
            }
            finally
            {
                // Closing jsonReader also closes the StringReader it wraps by default, so reader
                // is closed twice here; a repeated Close on a StringReader has no effect.
                if (reader != null)
                {
                    reader.Close();
                }

                if (jsonReader != null)
                {
                    jsonReader.Close();
                }
            }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1725:ParameterNamesShouldMatchBaseDeclaration", MessageId = "0#")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1725:ParameterNamesShouldMatchBaseDeclaration", MessageId = "1#")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        public object GetSingleValue(string packedData, string tokenPath)
        {
            if (string.IsNullOrEmpty(packedData))
            {
                throw new ArgumentNullException(nameof(packedData));
            }

            if (string.IsNullOrEmpty(tokenPath))
            {
                throw new ArgumentNullException(nameof(tokenPath));
            }

            StringReader reader = null;
            JsonTextReader jsonReader = null;

            try
            {
                reader = new StringReader(packedData);
                jsonReader = new JsonTextReader(reader);
                // The whole document is the search base, so e.g. "user.name" on
                // {"user":{"name":"a"}} returns "a"; a path that matches nothing makes token null,
                // and the method then returns null.
                JToken token = ((JToken)new JsonSerializer().Deserialize(jsonReader))?.SelectToken(tokenPath);
                return token?.ToObject<object>();
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                }

                if (jsonReader != null)
                {
                    jsonReader.Close();
                }
            }
        }

        /// <summary>
        /// A different type of root field, meaning we're either an array or a complex object
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue")]
        public enum RootTypeEnum
        {
            Object = 1,
            Array = 2
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        private static IList<Dictionary<string, object>> ParseArray(JArray array, Dictionary<string, string> queries)
        {
            IList<Dictionary<string, object>> result = new List<Dictionary<string, object>>();

            // Each array element becomes one row, in array order, with every query path resolved
            // relative to that element, so [{"id":1},{"id":2}] with {"Id":"id"} gives two rows, Id
            // 1 then Id 2.
            foreach (JToken element in array)
            {
                Dictionary<string, object> row = new Dictionary<string, object>();
                foreach (KeyValuePair<string, string> query in queries)
                {
                    // A path with no match still adds the key with a null value, so every row has
                    // one entry per query; an empty queries dictionary gives one empty row per
                    // element.
                    object value = element.SelectToken(query.Value)?.ToObject<object>();
                    row.Add(query.Key, value);
                }

                result.Add(row);
            }

            return result;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        private static IList<Dictionary<string, object>> ParseObject(JObject jsonObject, Dictionary<string, string> queries, string rootElement)
        {
            // Null and empty rootElement both mean the object itself is the single source of one
            // row.
            if (!string.IsNullOrEmpty(rootElement))
            {
                return ParseComplexObject(jsonObject, queries, rootElement);
            }

            return ParseSimpleObject(jsonObject, queries); // The base of the token is an object
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        private static IList<Dictionary<string, object>> ParseComplexObject(JObject jsonObject, Dictionary<string, string> queries, string rootElement)
        {
            IList<Dictionary<string, object>> result = new List<Dictionary<string, object>>();
            // rootElement is a path from the top object, e.g. "data.items" on
            // {"data":{"items":[...]}} reaches the inner array.
            JToken root = jsonObject.SelectToken(rootElement);
            if (root == null)
            {
                // A root path that matches nothing yields an empty list rather than a row of
                // nulls.
                return result;
            }

            // An array under the root is expanded into one row per element, exactly as a top-level
            // array would be.
            if (root is JArray array)
            {
                return ParseArray(array, queries);
            }

            // Any other token under the root yields one row whose query paths are resolved
            // relative to that token, not to the top object.
            Dictionary<string, object> row = new Dictionary<string, object>();
            foreach (KeyValuePair<string, string> query in queries)
            {
                object value = root.SelectToken(query.Value)?.ToObject<object>();
                row.Add(query.Key, value);
            }

            result.Add(row);

            return result;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        private static IList<Dictionary<string, object>> ParseSimpleObject(JObject jsonObject, Dictionary<string, string> queries)
        {
            IList<Dictionary<string, object>> result = new List<Dictionary<string, object>>();
            // This gives the same row shape as the single-row case of ParseComplexObject, but the
            // paths are resolved against the whole object; ToDictionary throws
            // ArgumentNullException if queries is null.
            Dictionary<string, object> row = queries.ToDictionary(query => query.Key, query => jsonObject.SelectToken(query.Value)?.ToObject<object>());
            result.Add(row);

            return result;
        }

        /// <summary>
        /// Unpacks a root element already in Json objects.  For advanced scenarios.
        /// </summary>
        /// <param name="packedData">The object to unpack</param>
        /// <param name="queries">A mapping of key names and to JSON paths</param>
        /// <param name="rootElement">The key path used to find the root element!</param>
        /// <returns>A list of dictionaries</returns>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        public static IList<Dictionary<string, object>> UnpackData(JObject packedData, Dictionary<string, string> queries, string rootElement)
        {
            // Takes an object that is already parsed and skips the text checks and deserialization
            // of the string overload; these static overloads cannot be reached through IUnpacker.
            return ParseObject(packedData, queries, rootElement);
        }

        /// <summary>
        /// Unpacks a root element already in Json objects.  For advanced scenarios.
        /// </summary>
        /// <param name="packedData">The object to unpack</param>
        /// <param name="queries">A mapping of key names and to JSON paths</param>
        /// <returns>A list of dictionaries</returns>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        public static IList<Dictionary<string, object>> UnpackData(JArray packedData, Dictionary<string, string> queries)
        {
            // Each element of the array becomes one row with paths relative to it, the same as
            // when a top-level JSON array is parsed from text.
            return ParseArray(packedData, queries);
        }
    }
}
