using System;
using System.Collections.Generic;
using System.Linq;

using Newtonsoft.Json.Linq;

using GarbeNix.Common.Rest.Unpackers;


namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers
{
    /// <summary>
    /// Adapter that passes column queries and the root element to the shared REST JSON unpacker.
    /// </summary>
    public class JsonUnpacker : IUnpacker, IJsonObjectUnpacker, IGetSingleToken
    {
        public enum RootTypeEnum
        {
            Object = 1,
            Array = 2,
        }

        private readonly Dictionary<string, string> _queries;
        private readonly string _rootElement;
        private readonly GarbeNix.Common.Rest.Unpackers.JsonUnpacker _restJsonUnpacker;

        /// <param name="queries">dictionary with columnNames as Keys(strings) and queries to get values as values(strings). This dictionary should never be null</param>
        /// <param name="rootElement">root route at which to begin unpacking(getting the values from the queries)</param>
        public JsonUnpacker(Dictionary<string, string> queries, string rootElement)
        {
            if (queries == null)
            {
                throw new ArgumentNullException("queries");
            }
            _queries = queries;
            _rootElement = rootElement;
            _restJsonUnpacker = new GarbeNix.Common.Rest.Unpackers.JsonUnpacker();
        }

        /// <summary>
        /// string of JSON to unpack
        /// </summary>
        /// <param name="packedData">string of JSON to unpack</param>
        /// <returns>list of dictionaries where each dictionary key is a column name and each value is the value associated with that column name(path).
        /// Each dictionary could conceivably be a row in a table</returns>
        public List<Dictionary<string, object>> UnpackData(string packedData)
        {
            // Empty or null text is rejected, so the transform routes such rows through its error
            // handling rather than producing nothing.
            if (string.IsNullOrEmpty(packedData))
            {
                throw new ArgumentNullException("packedData");
            }

            return _restJsonUnpacker.UnpackData(_queries, _rootElement, packedData).ToList();
        }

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

            return  _restJsonUnpacker.GetSingleValue(packedData, tokenPath);
        }

        /// <returns>list of dictionaries where each dictionary key is a column name and each value is the value associated with that column name(path).
        /// Each dictionary could conceivably be a row in a table</returns>
        public List<Dictionary<string, object>> UnpackData(JObject packedData)
        {
            return GarbeNix.Common.Rest.Unpackers.JsonUnpacker.UnpackData(packedData, _queries, _rootElement).ToList();
        }

        /// <summary>
        /// The root element is not applied to arrays; the queries run directly against the array.
        /// </summary>
        public List<Dictionary<string, object>> UnpackData(JArray packedData)
        {
            return GarbeNix.Common.Rest.Unpackers.JsonUnpacker.UnpackData(packedData, _queries).ToList();
        }
    }
}
