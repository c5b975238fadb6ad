/*
 * Pulls data from a REST endpoint page by page and writes each unpacked record as a row into a
 * pipeline buffer. BuildBuffer drives the loop: it calls the connection with retries, passes the
 * response text to the unpacker, and writes the resulting rows through BuildBufferRow. It then
 * reads a cursor token from the response and requests another page, either by replacing the URL or
 * by setting a query string parameter. Failed status codes either go to an optional error buffer
 * or raise RestResponseException.
 */
using GarbeNix.TaskFactory.ConnectionManagers.Enums;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;

namespace GarbeNix.TaskFactory.Components.Sources.Rest
{
    public class RestApiToBuffer
    {
        #region private fields
        private readonly IRestConnection restConnection;
        private readonly IPipelineBufferWrapper bufferWrapper;
        private readonly IUnpacker unpacker;
        private readonly Dictionary<string, int> bufferIndexes;
        /// <summary>
        /// Only status 200 counts as success; any other code, including other 2xx codes, takes the
        /// retry and failure path.
        /// </summary>
        private const int SUCCESS_CODE = 200;
        /// <summary>
        /// When null, OnDebugInfo discards messages.
        /// </summary>
        private DebugInfoHandler debugInfo = null;
       
        #endregion

        #region public fields
        /// <summary>
        /// All four dependencies are required, and a null one raises ArgumentNullException naming
        /// it. bufferIndexes maps each unpacked field name to its column index in bufferWrapper.
        /// </summary>
        public RestApiToBuffer(IRestConnection connection, IPipelineBufferWrapper bufferWrapper, IUnpacker unpacker, Dictionary<string, int> bufferIndexes)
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

            this.restConnection = connection;
            this.bufferWrapper = bufferWrapper;
            this.unpacker = unpacker;
            this.bufferIndexes = bufferIndexes;
        }

        public DebugInfoHandler DebugInfo
        {
            get { return this.debugInfo; }
            set { this.debugInfo = value; }
        }

        /// <summary>
        /// Name of the query string parameter that carries the cursor when paging is not URL based.
        /// </summary>
        public string ApiCursorQueryStringToken { get; set; }

        /// <summary>
        /// Path, resolved by the unpacker's single-token lookup, to the value that identifies the
        /// next page.
        /// </summary>
        public string ApiCursorTokenPath { get; set; }

        /// <summary>
        /// Cursor value meaning no more pages; it is also the default next cursor when no token is
        /// found.
        /// </summary>
        public string ApiCursorDoneValue { get; set; }

        /// <summary>
        /// When true, the cursor token becomes the full URL of the next request instead of a query
        /// parameter value.
        /// </summary>
        public bool ApiIsUrlBasedCursor { get; set; }

        public string ErrorResponsePath { get; set; }

        /// <summary>
        /// Limit on attempts per page; at least one attempt is made even when this is zero.
        /// </summary>
        public int NumberOfRetries { get; set; }

        /// <summary>
        /// Handed to the connection before each call and read back after it, so cookies carry
        /// across retries and pages.
        /// </summary>
        public CookieContainer CookieContainer { get; set; }

        /// <summary>
        /// Optional; when set, a failed status writes one error row here instead of throwing.
        /// </summary>
        public IPipelineBufferWrapper HttpStatusErrorOutputBuffer { get; set; }

        #endregion

        #region public methods

        /// <summary>
        /// Raise the OnDebugInfo event
        /// </summary>
        public void OnDebugInfo(string message)
        {
            debugInfo?.Invoke(message);
        }

        /// <summary>
        /// Build the buffer using the specified parameters.
        /// </summary>
        /// <param name="url">The URL to use to make the requests</param>
        /// <param name="parameters">The parameters to use to populate the buffer</param>
        /// <param name="numberOfSecondsBetweenCalls">How long to wait between rest API calls.</param>
        /// <exception cref="ArgumentNullException">When required paramaters are not provided.</exception>
        /// <exception cref="NotSupportedException">When something is not configured properly for generating the buffers.</exception>
        public void BuildBuffer(string url, IList<EndpointParameterWithValue> parameters, WebRequestMethod httpMethod, string postData, string contentType, int numberOfSecondsBetweenCalls = 0)
        {
            // parameters must be non-null because query-string cursor paging adds to or updates
            // this list in place; url and parameters are the only inputs the loop changes between
            // pages.
            if (parameters == null)
            {
                throw new ArgumentNullException("parameters");
            }

            // currentCursor holds the last non-empty cursor applied; nextCursor holds the one read
            // from the latest response.
            string nextCursor = string.Empty;
            string currentCursor = string.Empty;

            do
            {
                // With NumberOfRetries = 3, three failures move retry through 1, 2 and 3 and the
                // loop stops; with 0 or 1 only one call is made. A pause follows every failed
                // attempt, including the last.
                int retry = 0;
                bool success = false;
                string results;
                do
                {
                    if (CookieContainer != null)
                    {
                        // Handle Cookies
                        this.restConnection.CookieContainer = this.CookieContainer;
                    }

                    // The outcome is read back through LastStatus, LastStatusMessage and LastUrl
                    // on the connection.
                    results = this.restConnection.GetStringFromEndPoint(url, parameters, httpMethod, postData, contentType);

                    // Handle Cookies
                    this.CookieContainer = this.restConnection.CookieContainer;

                    if (this.restConnection.LastStatus != SUCCESS_CODE)
                    {
                        OnDebugInfo(string.Format(CultureInfo.InvariantCulture, "Failed to connect to {0}. Error response code was '{1}' with error message '{2}'. Will retry now if configured to retry.",
                            this.restConnection.LastUrl, this.restConnection.LastStatus, this.restConnection.LastStatusMessage));
                        retry++;
                        ThreadSleep(numberOfSecondsBetweenCalls);
                    }
                    else
                    {
                        success = true; // Success no need to retry
                        break;
                    }
                }
                while (retry < NumberOfRetries);

                // See if statuses need to be checked
                if (!success && this.restConnection.LastStatus != SUCCESS_CODE)
                {
                    if (this.HttpStatusErrorOutputBuffer != null)
                    {
                        PopulateHttpStatusErrorOutputBuffer(results);
                    }
                    else
                    {
                        throw new RestResponseException(String.Format(CultureInfo.InvariantCulture, "An error was detected while executing. Status was '{0}'. Status message was '{1}'. Response was '{2}'",
                            this.restConnection.LastStatus, this.restConnection.LastStatusMessage, results ?? string.Empty));
                    }

                    this.bufferWrapper.SetEndOfRowset();
                    return;
                }

                List<Dictionary<string, object>> rows = null;
                // Defaulting to the done value ends the outer loop after this page unless a cursor
                // token is configured and found.
                nextCursor = this.ApiCursorDoneValue;

                rows = this.unpacker.UnpackData(results);

                // Verify that there is some data
                if (!rows.Any())
                {
                    // Advanced: Can there be an 'Error Token' in the XML/Json?
                    if (!string.IsNullOrEmpty(results) && !string.IsNullOrEmpty(this.ErrorResponsePath))
                    {
                        var errorToken = GetIGetSingleTokenUnpacker().GetSingleToken(results, this.ErrorResponsePath);
                        if (errorToken != null)
                        {
                            throw new RestResponseException(String.Format(CultureInfo.InvariantCulture, "An error was detected in the response. Response was '{0}'", results));
                        }
                    }
                }

                OnDebugInfo(string.Format(CultureInfo.InvariantCulture,
                    "{0} row(s) returned from call to - '{1}'", rows.Count, this.restConnection.LastUrl));

                // Note: Since some API streams return a max amount of rows you will need to look at the cursor values here, also note they could be a URL

                OnDebugInfo(string.Format(CultureInfo.InvariantCulture, "Raw results: {0}", results));

                // A cursor is read only when a token path is set together with either a query
                // parameter name or URL-based paging. A missing token falls back to the done
                // value.
                if ((!string.IsNullOrEmpty(ApiCursorQueryStringToken) && !string.IsNullOrEmpty(ApiCursorTokenPath)) ||
                    (ApiIsUrlBasedCursor && !string.IsNullOrEmpty(ApiCursorTokenPath)))
                {
                    nextCursor = GetIGetSingleTokenUnpacker().GetSingleToken(results, ApiCursorTokenPath)?.ToString() ?? ApiCursorDoneValue;
                }

                // Rows are written before the cursor is acted on, so each page's rows reach the
                // buffer even if a later request fails.
                foreach (var row in rows)
                {
                    BuildBufferRow(row);
                }

                // Stops an endless loop when the API keeps returning the same cursor. On the first
                // page currentCursor is empty, so an empty next cursor also stops here.
                if (nextCursor == currentCursor)
                {
                    // The cursor did not change, stop looping
                    break;
                }

                if (nextCursor == ApiCursorDoneValue)
                {
                    // Done getting the results
                }
                else if (currentCursor != nextCursor)
                {
                    if (this.ApiIsUrlBasedCursor)
                    {
                        url = nextCursor;
                    }
                    else
                    {
                        // Example: with the parameter name "cursor", a first token "abc" adds
                        // cursor=abc, and a later token "def" overwrites that same entry instead
                        // of adding a second one.
                        if (parameters.All(x => x.Name != ApiCursorQueryStringToken))
                        {
                            parameters.Add(new EndpointParameterWithValue(ApiCursorQueryStringToken, nextCursor));
                        }
                        else
                        {
                            parameters.First(x => x.Name == ApiCursorQueryStringToken).Value = nextCursor;
                        }
                    }
                }

                // Empty cursors are not recorded, so currentCursor keeps the last real value.
                if (!string.IsNullOrEmpty(nextCursor))
                {
                    currentCursor = nextCursor;
                }

                // The pause also runs after the final page, before the loop condition is checked.
                ThreadSleep(numberOfSecondsBetweenCalls);
            }
            while (nextCursor != ApiCursorDoneValue);

            // On normal completion the optional error buffer is also ended, even though no error
            // row was written to it.
            this.bufferWrapper.SetEndOfRowset();
            this.HttpStatusErrorOutputBuffer?.SetEndOfRowset();
        }

        #endregion

        #region private methods
        /// <summary>
        /// Converts seconds to milliseconds for Thread.Sleep; zero or negative values skip both the
        /// pause and its debug message.
        /// </summary>
        private void ThreadSleep(int numberOfSeconds)
        {
            if (numberOfSeconds > 0)
            {
                OnDebugInfo(string.Format(CultureInfo.InvariantCulture, "Waiting {0} seconds until the next call", numberOfSeconds));
                // Pause for the round trip
                Thread.Sleep(numberOfSeconds * 1000);
            }
        }

        /// <summary>
        /// Cursor lookup and error-token lookup both need IGetSingleToken, so an unpacker without
        /// it raises NotSupportedException only when one of those lookups is reached.
        /// </summary>
        private IGetSingleToken GetIGetSingleTokenUnpacker()
        {
            var singleTokenUnpacker = this.unpacker as IGetSingleToken;
            if (singleTokenUnpacker == null)
            {
                throw new NotSupportedException(string.Format(CultureInfo.InvariantCulture, "The selected unpacker type of '{0}' does not support getting a single token. This error occurred while trying to retrieve the Next Cursor Token.", this.unpacker.GetType()));
            }
            return singleTokenUnpacker;
        }

        /// <summary>
        /// Populate the Http Status Error Output buffer with error values
        /// </summary>
        /// <param name="results">The results to put into the buffer</param>
        private void PopulateHttpStatusErrorOutputBuffer(string results)
        {
            // The column layout is fixed: index 0 holds the status message, 1 the status code, and
            // 2 the response body as UTF-16 blob bytes, which is left unset when the response is
            // empty.
            HttpStatusErrorOutputBuffer.AddRow();

            this.HttpStatusErrorOutputBuffer[1] = this.restConnection.LastStatus;
            this.HttpStatusErrorOutputBuffer[0] = this.restConnection.LastStatusMessage;
            if (!string.IsNullOrEmpty(results))
            {
                HttpStatusErrorOutputBuffer.AddBlobData(2, Encoding.Unicode.GetBytes(results));
            }

            // Ending the rowset here, before BuildBuffer returns, means the error buffer gets at
            // most one row per BuildBuffer call.
            HttpStatusErrorOutputBuffer.SetEndOfRowset();
        }

        private void BuildBufferRow(Dictionary<string, object> row)
        {
            // Each dictionary becomes one buffer row, and each key must exist in bufferIndexes;
            // otherwise the lookup fails and is reported through the wrapping exception below.
            this.bufferWrapper.AddRow();

            foreach (var col in row)
            {
                try
                {
                    if (col.Value == null)
                    {
                        this.bufferWrapper.SetNull(this.bufferIndexes[col.Key]);
                    }
                    else
                    {
                        // Blob columns (DT_IMAGE, DT_NTEXT, DT_TEXT) take data through
                        // AddBlobData, so the value's string form is written as UTF-16 bytes.
                        // Other types are assigned as the object itself.
                        if ((this.bufferWrapper.GetColumnInfo(this.bufferIndexes[col.Key]).DataType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE) ||
                            (this.bufferWrapper.GetColumnInfo(this.bufferIndexes[col.Key]).DataType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT) ||
                            (this.bufferWrapper.GetColumnInfo(this.bufferIndexes[col.Key]).DataType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT))
                        {
                            this.bufferWrapper.AddBlobData(this.bufferIndexes[col.Key], Encoding.Unicode.GetBytes(col.Value.ToString()));
                        }
                        else
                        {
                            this.bufferWrapper[this.bufferIndexes[col.Key]] = col.Value;
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Any failure, including an unknown key or a type mismatch, is rethrown with
                    // the column name and value added. The original message is kept, but the
                    // original exception is not attached.
                    throw new Exception(string.Format(CultureInfo.InvariantCulture, "An error occurred trying to set the value of the '{0}' column to '{1}'. Error was {2}", col.Key, col.Value == null ? "Null" : col.Value.ToString(), ex.Message));
                }
            }
        }
        #endregion

        #region delegates

        /// <summary>
        /// Signature for DebugInfo handlers, which receive each progress and raw-response message.
        /// </summary>
        public delegate void DebugInfoHandler(string message);

        #endregion
    }
}
