#region Using Statements
using System;
using System.Collections.Generic;

using Newtonsoft.Json.Linq;

using CommonUnpacker = GarbeNix.Common.Rest.Unpackers.JsonUnpacker;
#endregion // Using Statements

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers
{
    /// <summary>
    /// An IUnpacker for JSON data.
    /// </summary>
    public class JsonUnpacker : IUnpacker,
        IJsonObjectUnpacker,
        IGetSingleToken
    {
        #region Data

        /// <summary>
        /// The map of column names to JSON token paths.
        /// </summary>
        private readonly Dictionary<string, string> queries;

        /// <summary>
        /// The token path for the root element.
        /// </summary>
        private readonly string rootElement;

        /// <summary>
        /// The common JSON unpacker.
        /// </summary>
        private readonly CommonUnpacker unpacker;

        #endregion // Data

        /// <summary>
        /// The default JsonUnpacker constructor.
        /// </summary>
        /// <param name="queries">A map of column names to JSON token paths. This cannot be null, but can be empty.</param>
        /// <param name="rootElement">The token path to the root element. This can be null or empty.</param>
        /// <exception cref="System.ArgumentNullException"><para><paramref name="queries"/> null</para></exception>
        public JsonUnpacker(Dictionary<string, string> queries, string rootElement)
        {
            if (queries == null)
            {
                throw new ArgumentNullException("queries");
            }

            this.queries = queries;
            this.rootElement = rootElement;
            this.unpacker = new CommonUnpacker();
        }

        /// <summary>
        /// Unpacks the given data.
        /// </summary>
        /// <param name="packedData">The packed data. This cannot be null or empty.</param>
        /// <returns>A list of dictionaries where they key is the column name and the value is the respective value for the column.</returns>
        /// <exception cref="System.ArgumentNullException"><para><paramref name="packedData"/> is null or empty</para></exception>
        public List<Dictionary<string, object>> UnpackData(string packedData)
        {
            // An empty string is rejected with the same exception as null.
            if (string.IsNullOrEmpty(packedData))
            {
                throw new ArgumentNullException("packedData");
            }

            // The common unpacker's result is cast to a list. This cast throws
            // InvalidCastException if a different collection type is returned.
            return (List<Dictionary<string, object>>)unpacker.UnpackData(queries, rootElement, packedData);
        }

        /// <summary>
        /// Returns one value selected by tokenPath from the JSON text; both arguments must be
        /// non-empty.
        /// </summary>
        public object GetSingleToken(string packedData, string tokenPath)
        {
            if (string.IsNullOrEmpty(packedData))
            {
                throw new ArgumentNullException("packedData");
            }
            if (string.IsNullOrEmpty(tokenPath))
            {
                throw new ArgumentNullException("tokenPath");
            }

            return unpacker.GetSingleValue(packedData, tokenPath);
        }

        /// <summary>
        /// Unpacks an already parsed object, starting at the configured root path.
        /// </summary>
        public List<Dictionary<string, object>> UnpackData(JObject packedData)
        {
            return (List<Dictionary<string, object>>)CommonUnpacker.UnpackData(packedData, queries, rootElement);
        }

        /// <summary>
        /// Unpacks an already parsed array; the root path is not applied to arrays.
        /// </summary>
        public List<Dictionary<string, object>> UnpackData(JArray packedData)
        {
            return (List<Dictionary<string, object>>)CommonUnpacker.UnpackData(packedData, queries);
        }

        /// <summary>
        /// An enumeration of the choices when using a JsonReader with a JSON string.
        /// </summary>
        public enum RootTypeEnum : int
        {
            /// <summary>
            /// The data will be loaded into a JObject.
            /// </summary>
            Object = 1,

            /// <summary>
            /// The data will be loaded into a JArray.
            /// </summary>
            Array = 2
        }
    }
}
