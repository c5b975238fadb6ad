/*
 * Pulls rows from a REST endpoint into a pipeline buffer, following cursor-based paging until a
 * done value is reached. BuildBuffer calls the connection with retries and hands each response
 * body to the unpacker. It writes every unpacked dictionary as one buffer row through the column
 * index map, then reads the next page's cursor from the response. The cursor either goes into a
 * named query parameter or becomes the whole next URL. A failed call ends the main rowset early
 * and, when an error buffer is attached, records the status, message and body there.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Threading;
using GarbeNix.TaskFactory.ConnectionManagers.Enums;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;


namespace GarbeNix.TaskFactory.Components.Sources.Rest
{
    public class RestApiToBuffer
    {
        private readonly IRestConnection _connection;
        private readonly IPipelineBufferWrapper _bufferWrapper;
        private readonly IUnpacker _unpacker;
        /// <summary>
        /// Maps each key the unpacker produces to a column index in the buffer.
        /// </summary>
        private readonly Dictionary<string, int> _bufferIndexes;
        /// <summary>
        /// Only exactly 200 counts as success; any other code, other 2xx codes included, goes down
        /// the retry path.
        /// </summary>
        private const int SuccessStatus = 200;

        public delegate void DebugInfoHandler(string message);

        public DebugInfoHandler DebugInfo { get; set; }

        public RestApiToBuffer(IRestConnection connection, IPipelineBufferWrapper bufferWrapper, IUnpacker unpacker,
            Dictionary<string, int> bufferIndexes)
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

        /// <summary>
        /// Name of the query parameter that carries the cursor when the cursor is not URL-based.
        /// </summary>
        public string ApiCursorQueryStringToken { get; set; }

        public string ApiCursorTokenPath { get; set; }

        /// <summary>
        /// Value that ends paging; it also becomes the cursor when the response has no token at
        /// ApiCursorTokenPath, so a missing token ends the loop.
        /// </summary>
        public string ApiCursorDoneValue { get; set; }

        /// <summary>
        /// When true, the token read from the response replaces the whole request URL for the next
        /// page.
        /// </summary>
        public bool ApiIsUrlBasedCursor { get; set; }

        /// <summary>
        /// Checked only when a response unpacks to no rows; a non-null token at this path turns the
        /// response into a RestResponseException.
        /// </summary>
        public string ErrorResponsePath { get; set; }

        /// <summary>
        /// Counts total attempts: the call loop always runs once, so 0 or 1 give one attempt and 3
        /// gives up to three.
        /// </summary>
        public int NumberOfRetries { get; set; }

        /// <summary>
        /// Optional; after a final failed call it gets one row with the message in column 0, the
        /// status in column 1 and the body as blob data in column 2.
        /// </summary>
        public IPipelineBufferWrapper HttpStatusErrorOutputBuffer { get; set; }

        /// <summary>
        /// Does nothing when no handler is attached.
        /// </summary>
        public void OnDebugInfo(string message)
        {
            if (DebugInfo != null)
                DebugInfo(message);
        }

        public void BuildBuffer(string url, IList<EndpointParameterWithValue> parameters, WebRequestMethod httpMethod, string postData, string contentType, int numberOfSecondsBetweenCalls = 0)
        {
            if (parameters == null) throw new ArgumentNullException("parameters");

            var previousCursorValue = string.Empty;
            var lastCursorValue = string.Empty;
            do
            {
                var retries = 0;
                bool worked = false;
                string results;
                do
                {
                    results = _connection.GetStringFromEndPoint(url, parameters, httpMethod, postData, contentType);
                    if (_connection.LastStatus != SuccessStatus)
                    {

                        OnDebugInfo(string.Format(CultureInfo.InvariantCulture, "Failed to connect to {0}. Error response code was '{1}' with error message '{2}'. Will retry now if configured to retry.", _connection.LastUrl, _connection.LastStatus, _connection.LastStatusMessage));

                        retries += 1;
                        // The pause follows every failure, the last one included, before the
                        // method gives up.
                        PauseExecution(numberOfSecondsBetweenCalls);
                    }
                    else
                    {
                        worked = true;
                        break;
                    }
                } while (retries < NumberOfRetries);

                // Ends the main rowset and stops paging; rows from earlier pages stay written.
                if (!worked && _connection.LastStatus != SuccessStatus)
                {
                    if (HttpStatusErrorOutputBuffer != null)
                        SetHttpStatusErrorOutputBuffer(results);
                    _bufferWrapper.SetEndOfRowset();
                    return;
                }

                List<Dictionary<string, object>> resultsList = null;
                // Defaults the cursor to the done value, so without cursor settings the outer loop
                // runs exactly once.
                lastCursorValue = ApiCursorDoneValue;

                resultsList = _unpacker.UnpackData(results);

                //If there are no results, then an error occurred. Determine if it was an actual error in the results.
                if (!resultsList.Any() && !string.IsNullOrEmpty(results) && !string.IsNullOrEmpty(ErrorResponsePath) &&
                    GetSingleTokenUnpacker().GetSingleToken(results, ErrorResponsePath) != null)

                {
                    // The unpacker must also implement IGetSingleToken, or NotSupportedException
                    // is raised instead.
                    throw new RestResponseException(string.Format(CultureInfo.InvariantCulture,
                                      "An error was detected in the response. Response was '{0}'", results));

                }
                
                
                OnDebugInfo(string.Format(CultureInfo.InvariantCulture, "{0} row(s) returned from call to - '{1}'",
                                          resultsList.Count, _connection.LastUrl));
                OnDebugInfo(string.Format(CultureInfo.InvariantCulture, "Raw results: {0}", results));

                // A cursor is read only when a token path is set together with either a query
                // parameter name or the URL-based flag.
                if ((!string.IsNullOrEmpty(ApiCursorQueryStringToken) && !string.IsNullOrEmpty(ApiCursorTokenPath)) ||
                    (ApiIsUrlBasedCursor && !string.IsNullOrEmpty(ApiCursorTokenPath)))
                {
                    lastCursorValue = GetSingleTokenUnpacker().GetSingleToken(results, ApiCursorTokenPath)?.ToString() ??
                                      ApiCursorDoneValue;
                }

                // Rows are written before the repeat check, so a page that repeats the previous
                // cursor still adds its rows.
                foreach (var result in resultsList)
                {
                    SetBufferValuesFromResults(result);
                }

                // With done value empty: page one yields 'abc', so the cursor parameter becomes
                // 'abc'; if page two yields 'abc' again, requesting it would fetch the same page
                // forever, so paging stops here.
                if (lastCursorValue == previousCursorValue)
                {
                    break; //Abort infinite loop
                }

                //set parameter to this value and call next URL
                if (lastCursorValue != ApiCursorDoneValue && previousCursorValue != lastCursorValue)
                {
                    // A URL-based cursor replaces the URL; otherwise the cursor parameter is added
                    // to the caller's list the first time and updated in place on later pages.
                    if (ApiIsUrlBasedCursor)
                    {
                        url = lastCursorValue;
                    }
                    else if (parameters.All(x => x.Name != ApiCursorQueryStringToken))
                    {
                        parameters.Add(new EndpointParameterWithValue(ApiCursorQueryStringToken, lastCursorValue));
                    }
                    else
                    {
                        parameters.First(x => x.Name == ApiCursorQueryStringToken).Value = lastCursorValue;
                    }
                }

                // An empty cursor leaves previousCursorValue unchanged, so the repeat check
                // compares against the last non-empty cursor.
                if (!string.IsNullOrEmpty(lastCursorValue))
                {
                    previousCursorValue = lastCursorValue;
                }

                // The pause runs after every page, including the last one before the loop ends.
                PauseExecution(numberOfSecondsBetweenCalls);
            } while (lastCursorValue != ApiCursorDoneValue);
            _bufferWrapper.SetEndOfRowset();
            // The error buffer is closed here even though no row was written to it.
            if (HttpStatusErrorOutputBuffer != null)
                HttpStatusErrorOutputBuffer.SetEndOfRowset();
        }

        private void PauseExecution(int numberOfSecondsBetweenCalls)
        {
            // Zero or negative means no wait.
            if (numberOfSecondsBetweenCalls <= 0)
                return;

            OnDebugInfo(string.Format(CultureInfo.InvariantCulture, "Waiting {0} seconds until the next call", numberOfSecondsBetweenCalls));
            // Seconds become milliseconds, so 5 gives Thread.Sleep(5000), blocking the calling
            // thread.
            Thread.Sleep(numberOfSecondsBetweenCalls * 1000);

        }

        private IGetSingleToken GetSingleTokenUnpacker()
        {
            // Both cursor reads and error detection go through this cast.
            var singleTokenUnpacker = _unpacker as IGetSingleToken;
            if (singleTokenUnpacker == null)
            {
                throw new NotSupportedException(String.Format(CultureInfo.InvariantCulture, "The selected unpacker type of '{0}' does not support getting a single token. This error occurred while trying to retrieve the Next Cursor Token.", _unpacker.GetType()));
            }
            return singleTokenUnpacker;
        }

        private void SetHttpStatusErrorOutputBuffer(string results)
        {

            // Runs only when paging is abandoned, so the error rowset is closed right after its
            // single row.
            HttpStatusErrorOutputBuffer.AddRow();
            HttpStatusErrorOutputBuffer[1] = _connection.LastStatus;
            HttpStatusErrorOutputBuffer[0] = _connection.LastStatusMessage;
            if (!string.IsNullOrEmpty(results))
            {
                // The body is stored as UTF-16 bytes via Encoding.Unicode.
                HttpStatusErrorOutputBuffer.AddBlobData(2, Encoding.Unicode.GetBytes(results));
            }
            HttpStatusErrorOutputBuffer.SetEndOfRowset();


        }

        private void SetBufferValuesFromResults(Dictionary<string, object> result)

        {

            // Each key is looked up in _bufferIndexes; a key with no mapping raises
            // KeyNotFoundException inside the try.
            _bufferWrapper.AddRow();
            foreach (var kvp in result)
            {
                try
                {
                    if (kvp.Value == null)
                    {
                        _bufferWrapper.SetNull(_bufferIndexes[kvp.Key]);
                    }
                    else if (_bufferWrapper.GetColumnInfo(_bufferIndexes[kvp.Key]).DataType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT
                        || _bufferWrapper.GetColumnInfo(_bufferIndexes[kvp.Key]).DataType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT
                        || _bufferWrapper.GetColumnInfo(_bufferIndexes[kvp.Key]).DataType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE)
                    {
                        // Text, ntext and image columns take blob data, so the value's string form
                        // is stored as UTF-16 bytes.
                        _bufferWrapper.AddBlobData(_bufferIndexes[kvp.Key], Encoding.Unicode.GetBytes(kvp.Value.ToString()));
                    }
                    else
                    {
                        // Other column types get the value as-is, with any conversion left to the
                        // buffer wrapper.
                        _bufferWrapper[_bufferIndexes[kvp.Key]] = kvp.Value;
                    }
                }
                catch (Exception ex)
                {
                    // Any failure for a column, a missing mapping included, is rethrown naming the
                    // key and value, carrying over only the original message.
                    throw new Exception(String.Format(CultureInfo.InvariantCulture,
                                                      "An error occurred trying to set the value of the '{0}' column to '{1}'. Error was {2}",
                                                      kvp.Key, kvp.Value == null ? "Null" : kvp.Value.ToString(),
                                                      ex.Message));
                }
            }
        }
    }
}
