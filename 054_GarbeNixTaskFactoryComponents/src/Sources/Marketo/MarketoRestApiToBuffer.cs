/*
 * Pages through a REST endpoint and writes each returned record into a pipeline buffer.
 * BuildBuffer calls the connection and parses the text with Json.NET. The unpacker then turns the
 * JSON into rows of column-name/value pairs, and each name is mapped to a buffer column through
 * the supplied index dictionary. A nextPageToken found in an object response is written back into
 * the caller's parameter list, so the next call asks for the following page. The loop stops at the
 * first response without a token, and the rowset is then closed.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;

namespace GarbeNix.TaskFactory.Components.Sources.Marketo
{
    public class MarketoRestApiToBuffer
    {
        /// <summary>
        /// Used both as the JSON path read from each object response and as the name of the query
        /// parameter sent on the next call.
        /// </summary>
        private const string CursorField = "nextPageToken";

        private const string EndOfCursor = "";

        private const string ApiNextCursorToken = "nextPageToken";


        private readonly IRestConnection _connection;

        private readonly IPipelineBufferWrapper _bufferWrapper;

        private readonly IJsonObjectUnpacker _unpacker;

        /// <summary>
        /// Maps a column name produced by the unpacker to its index in the buffer; a name missing
        /// here makes the row assignment fail.
        /// </summary>
        private readonly Dictionary<string, int> _bufferIndexes;


        public MarketoRestApiToBuffer(IRestConnection connection, IPipelineBufferWrapper bufferWrapper, IJsonObjectUnpacker unpacker, Dictionary<string, int> bufferIndexes)
        {
            if (connection == null) throw new ArgumentNullException("connection");
            if (bufferWrapper == null) throw new ArgumentNullException("bufferWrapper");
            if (unpacker == null) throw new ArgumentNullException("unpacker");
            if (bufferIndexes == null) throw new ArgumentNullException("bufferIndexes");

            _connection = connection;
            _bufferWrapper = bufferWrapper;
            _unpacker = unpacker;
            _bufferIndexes = bufferIndexes;
        }

        public void BuildBuffer(string url, IList<EndpointParameterWithValue> parameters)
        {
            if (string.IsNullOrEmpty(url)) throw new ArgumentNullException("url");
            if (parameters == null) throw new ArgumentNullException("parameters");

            var nextCursor = string.Empty;

            do
            {
                // make the api call
                var json = GetResultsObject(_connection.GetStringFromEndPoint(url, parameters));

                // Reset on every pass, so an array response or an object without the token ends
                // the loop once its rows are written.
                nextCursor = "";
                List<Dictionary<string, object>> data = null;
                if (json is JObject)
                {
                    var temp = json as JObject;
                    var ro = temp.SelectToken(CursorField);
                    nextCursor = ro != null ? ro.ToString() : "";
                    data = _unpacker.UnpackData(temp);
                }
                else
                {
                    var jarry = json as JArray;
                    data = _unpacker.UnpackData(jarry);
                }

                foreach (var item in data)
                {
                    _bufferWrapper.AddRow();
                    // sets each field
                    foreach (var kvp in item)
                    {
                        try
                        {
                            // A key absent from _bufferIndexes, or a value the column rejects,
                            // fails here and is rethrown with the column name and value.
                            _bufferWrapper[_bufferIndexes[kvp.Key]] = kvp.Value;
                        }
                        catch (Exception e)
                        {
                            throw new Exception(string.Format("An error occurred trying to set the value of the '{0}' column to '{1}'. Error was {2}",
                                kvp.Key, kvp.Value.ToString(), e.Message));
                        }
                    }
                }
                // Add the next page token as a parameter for the next call
                if (nextCursor != "")
                {
                    // The caller's list is changed in place: the token is added on the first page
                    // and overwritten afterwards, e.g. tokens A then B leave one nextPageToken
                    // parameter holding B, not two.
                    if (parameters.All(x => x.Name != CursorField))
                    {
                        parameters.Add(new EndpointParameterWithValue(CursorField, nextCursor));
                    }
                    else
                    {
                        parameters.First(x => x.Name == CursorField).Value = nextCursor;
                    }
                }
            } while (nextCursor != EndOfCursor);
            _bufferWrapper.SetEndOfRowset();
        }


        // Static Methods
        private static object GetResultsObject(string results)
        {
            // Deserializing without a target type yields a JObject for a JSON object and a JArray
            // for an array, which is what BuildBuffer tests for.
            using (var stringReader = new StringReader(results))
            {
                // Create the reader.
                var reader = new JsonTextReader(stringReader);
                // now enure it is valid json
                JsonSerializer serializer = new JsonSerializer();
                return serializer.Deserialize(reader);
            }
        }
    }
}
