/*
 * Pages through a REST endpoint and writes each returned record as a row of a pipeline buffer.
 * BuildBuffer asks the connection for a JSON string, parses it into a JObject or JArray, and hands
 * it to the unpacker, which turns it into records keyed by field name. Each field name is looked
 * up in the supplied name-to-column-index map to find its buffer column. While a response object
 * carries a nextPageToken, that token is written into the caller's parameter list and the request
 * repeats. The rowset is closed only after the last page.
 */
namespace GarbeNix.TaskFactory.Components.Sources.Marketo
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;

    using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
    using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;

    using Newtonsoft.Json;
    using Newtonsoft.Json.Linq;

    public class MarketoRestApiToBuffer
    {
        private readonly IRestConnection _connection;
        private readonly IPipelineBufferWrapper _bufferWrapper;
        private readonly IJsonObjectUnpacker _unpacker;
        private readonly Dictionary<string, int> _bufferIndexes;

        private const string NextPageToken = "nextPageToken";
        private const string NextPageTokenValue = "";
        private const string TokenKey = "nextPageToken";

        public MarketoRestApiToBuffer(
            IRestConnection connection,
            IPipelineBufferWrapper bufferWrapper,
            IJsonObjectUnpacker unpacker,
            Dictionary<string, int> bufferIndexes)
        {
            if (connection == null)
            {
                throw new ArgumentNullException("connection");
            }
            if (bufferWrapper == null)
            {
                throw new ArgumentNullException("bufferWrapper");
            }
            if (unpacker == null)
            {
                throw new ArgumentNullException("unpacker");
            }
            if (bufferIndexes == null)
            {
                throw new ArgumentNullException("bufferIndexes");
            }
            this._connection = connection;
            this._bufferWrapper = bufferWrapper;
            this._unpacker = unpacker;
            this._bufferIndexes = bufferIndexes;
        }

        /// <summary>
        /// The parameters list is changed in place: after a paged response it holds a nextPageToken
        /// entry, so a caller reusing the list will send that token again.
        /// </summary>
        public void BuildBuffer(string url, IList<EndpointParameterWithValue> parameters)
        {
            if (string.IsNullOrEmpty(url))
            {
                throw new ArgumentNullException("url");
            }
            if (parameters == null)
            {
                throw new ArgumentNullException("parameters");
            }
            string nextPageToken = string.Empty;

            do
            {
                object result = JsonFromStringObject(this._connection.GetStringFromEndPoint(url, parameters));
                // Reset on every page so that a response without a token, or an array response,
                // ends the loop.
                nextPageToken = "";

                List<Dictionary<string, object>> records = null;
                if (result is JObject)
                {
                    JObject jsonObject = result as JObject;
                    // SelectToken returns null when the response has no nextPageToken property,
                    // and that is treated as the final page.
                    var token = jsonObject.SelectToken("nextPageToken");
                    nextPageToken = token != null ? token.ToString() : "";

                    records = this._unpacker.UnpackData(jsonObject);
                }
                else
                {
                    JArray jsonArray = result as JArray;
                    records = this._unpacker.UnpackData(jsonArray);
                }
                foreach (var recordData in records)
                {
                    // Each record becomes one buffer row, and its fields are then written into
                    // that row.
                    this._bufferWrapper.AddRow();

                    foreach (var fieldData in recordData)
                    {
                        try
                        {
                            // A field name missing from _bufferIndexes throws
                            // KeyNotFoundException; that error, like a failed assignment, is
                            // rethrown with the column name and value in the message.
                            this._bufferWrapper[this._bufferIndexes[fieldData.Key]] = fieldData.Value;
                        }
                        catch (Exception ex)
                        {
                            throw new Exception(string.Format("An error occurred trying to set the value of the '{0}' column to '{1}'. Error was {2}", fieldData.Key, fieldData.Value.ToString(), ex.Message));
                        }
                    }
                }
                // For example, a page returning nextPageToken "abc" either adds a parameter named
                // nextPageToken with value "abc" or overwrites the existing one, so the next
                // request asks for the following page.
                if (nextPageToken != "")
                {
                    if (parameters.All(x => x.Name != "nextPageToken"))
                    {
                        parameters.Add(new EndpointParameterWithValue("nextPageToken", nextPageToken));
                    }
                    else
                    {
                        parameters.First(x => x.Name == "nextPageToken").Value = nextPageToken;
                    }
                }
            } while (nextPageToken != "");
            // Reached only after a page comes back without a token.
            this._bufferWrapper.SetEndOfRowset();
        }

        /// <summary>
        /// Deserializing without a target type yields a JObject for a JSON object and a JArray for
        /// a JSON array, and BuildBuffer branches on that.
        /// </summary>
        private static object JsonFromStringObject(string inputString)
        {
            using (StringReader reader = new StringReader(inputString))
            {
                // parse
                var jsonTextReader = new JsonTextReader(reader);

                var serializer = new JsonSerializer();
                return serializer.Deserialize(jsonTextReader);
            }
        }
    }
}
