/*
 * Sends one HTTP request for each row of a pipeline buffer to a REST endpoint and routes the row
 * by the response status. For each row, HandleBuffer puts that row's column values into the
 * headers, URL and body in place of {{#n|name}} tokens. It then calls the shared connection and
 * repeats the call while the status is outside the valid list. On success the response text is
 * written to the output and the row goes to the regular output. On failure the row is handled
 * according to the configured error disposition. After each call the handler reads the
 * connection's LastStatus, LastStatusMessage and LastUrl, so it depends on these describing the
 * most recent request.
 */
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using GarbeNix.TaskFactory.ConnectionManagers.Enums;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;

namespace GarbeNix.TaskFactory.Components.Destinations.Rest
{
    public class RestDestinationBufferHandler
    {
        public delegate void DebugInfoHandler(string message);
        public DebugInfoHandler DebugInfo { get; set; }

        public void OnDebugInfo(string message)
        {
            DebugInfo?.Invoke(message);
        }

        private readonly IRestConnection _connection;
        /// <summary>
        /// Maps the number inside a token (the 3 in {{#3|Name}}) to a buffer column index. A token
        /// whose number is not a key here is left in the text unchanged.
        /// </summary>
        private readonly Dictionary<int, int> _bufferIndexes;
        private readonly string _baseEndpointUrl;
        private readonly List<Header> _headers;
        private readonly string _basePostBody;
        private readonly WebRequestMethod _httpAction;
        private readonly string _contentType;
        /// <summary>
        /// Each optional output column index is -1 when that column is absent, and the code skips
        /// writing to it.
        /// </summary>
        private readonly OutputBufferIndexes _outputBufferIndexes;
        private readonly int _outputId; 
        private readonly int _errorOutputId; 
        private readonly int[] _validStatusCodes;
        private readonly DTSRowDisposition _erroRowDisposition;
        /// <summary>
        /// This is the cap on total sends, not on extra retries; see the loop in HandleBuffer.
        /// </summary>
        private readonly int _numberOfRetries;

        /// <summary>
        /// Only connection, bufferIndexes and validStatusCodes are null-checked, and an empty
        /// baseEndpointUrl is also rejected. headers, basePostBody and contentType may be null.
        /// </summary>
        public RestDestinationBufferHandler(
            IRestConnection connection, 
            Dictionary<int, int> bufferIndexes, 
            string baseEndpointUrl, 
            List<Header> headers,
            string basePostBody,  
            WebRequestMethod httpAction, 
            string contentType,
            OutputBufferIndexes outputBufferIndexes, 
            int outputId, 
            int errorOutputId, 
            int[] validStatusCodes, 
            DTSRowDisposition erroRowDisposition, 
            int numberOfRetries = 0)
        {
            if (connection == null)
            {
                throw new ArgumentNullException("connection");
            }

            if (bufferIndexes == null)
            {
                throw new ArgumentNullException("bufferIndexes");
            }

            if (validStatusCodes == null)
            {
                throw new ArgumentNullException("validStatusCodes");
            }

            if (string.IsNullOrEmpty(baseEndpointUrl))
            {
                throw new ArgumentNullException("baseEndpointUrl");
            }

            _connection = connection;
            _bufferIndexes = bufferIndexes;
            _baseEndpointUrl = baseEndpointUrl;
            _headers = headers;
            _basePostBody = basePostBody;
            _httpAction = httpAction;
            _contentType = contentType;
            _outputBufferIndexes = outputBufferIndexes;
            _outputId = outputId;
            _errorOutputId = errorOutputId;
            _validStatusCodes = validStatusCodes;
            _erroRowDisposition = erroRowDisposition;
            _numberOfRetries = numberOfRetries;
        }

        public void HandleBuffer(IPipelineBufferWrapper bufferWrapper)
        {
            if (bufferWrapper == null)
            {
                throw new ArgumentNullException("bufferWrapper");
            }

            while (bufferWrapper.NextRow())
            {
                // Headers are rebuilt and assigned before every request because their values may
                // hold tokens that differ per row.
                _connection.Headers = GetConnectionHeaders(bufferWrapper);

                // Only the URL receives URL-encoded values; the body and headers get the raw text.
                string endpointUrl = ReplaceInputColumnValue(_baseEndpointUrl, bufferWrapper, true);
                string postBody = ReplaceInputColumnValue(_basePostBody, bufferWrapper);

                int count = 0;

                string result;
                // The do-while always sends at least once and stops as soon as a status is valid.
                // With _numberOfRetries of 3, a row failing every time is sent three times; with 0
                // or 1 it is sent once.
                do
                {
                    result = _connection.GetStringFromEndPoint(endpointUrl,
                                                                new List<EndpointParameterWithValue>(),
                                                                _httpAction,
                                                                postBody,
                                                                _contentType);

                    if (_validStatusCodes.Contains(_connection.LastStatus))
                    {
                        break;
                    }

                    OnDebugInfo(string.Format(CultureInfo.InvariantCulture,
                        "Failed to execute Rest Destination with url '{0}'. Error response code was '{1}' with error message '{2}'. Will retry now if configured to retry.",
                        _connection.LastUrl, _connection.LastStatus, _connection.LastStatusMessage));

                    count++;
                }
                while (count < _numberOfRetries);
                                
                // The loop can also end by running out of attempts, so the last status decides the
                // row's fate.
                if (!_validStatusCodes.Contains(_connection.LastStatus))
                {
                    HandleInvalidStatus(bufferWrapper, result);

                    // Skipping DirectRow keeps a failed row off the regular output. With
                    // RD_RedirectRow it has already gone to the error output; with any other
                    // non-failing disposition it goes nowhere.
                    continue;
                }

                // The response is stored as UTF-16 bytes in a blob column, and only when both the
                // text and the column exist.
                if (result != null && _outputBufferIndexes.ExecutionResultsIndex > -1)
                {
                    bufferWrapper.AddBlobData(_outputBufferIndexes.ExecutionResultsIndex, Encoding.Unicode.GetBytes(result));
                }

                bufferWrapper.DirectRow(_outputId);
            }
        }

        private void HandleInvalidStatus(IPipelineBufferWrapper bufferWrapper, string results)
        {
            switch (_erroRowDisposition)
            {
                // Throwing stops the remaining rows of this buffer from being processed.
                case DTSRowDisposition.RD_FailComponent:

                    throw new RestDestinationBufferHandlerException(string.Format(CultureInfo.InvariantCulture,
                        "The REST endpoint failed with an invalid status of '{0}' and a status description of '{1}'. The results retrieved from the server were '{2}'",
                        _connection.LastStatus, _connection.LastStatusMessage, results));

                case DTSRowDisposition.RD_RedirectRow:

                    SendErrorRow(bufferWrapper, results);

                    break;

                default:
                    break;
            }
        }

        private void SendErrorRow(IPipelineBufferWrapper bufferWrapper, string results)
        {
            if (_outputBufferIndexes.HttpErrorCodeIndex > -1)
            {
                bufferWrapper[_outputBufferIndexes.HttpErrorCodeIndex] = _connection.LastStatus;
            }

            if (_outputBufferIndexes.HttpErrorCodeDescriptionIndex > -1)
            {
                bufferWrapper[_outputBufferIndexes.HttpErrorCodeDescriptionIndex] = _connection.LastStatusMessage;
            }

            // The HTTP status and message sit in their own columns, so the error row gets the
            // fixed code -1 and column 0.
            if (!string.IsNullOrEmpty(results) && _outputBufferIndexes.ErrorResponseIndex > -1)
                bufferWrapper.AddBlobData(_outputBufferIndexes.ErrorResponseIndex, Encoding.Unicode.GetBytes(results));

            bufferWrapper.DirectErrorRow(_errorOutputId, -1, 0);
        }

        private List<Header> GetConnectionHeaders(IPipelineBufferWrapper buffer)
        {
            List<Header> headers = new List<Header>();

            // When no headers are configured, an empty list is assigned, which clears the
            // connection's headers for this row.
            foreach (var header in _headers ?? Enumerable.Empty<Header>())
            {
                string value;
                try
                {
                    value = ReplaceInputColumnValue(header.Value, buffer);
                }
                catch (Exception ex)
                {
                    // Any failure while filling in a header, such as an unsupported blob type, is
                    // rethrown carrying only its message.
                    throw new RestDestinationBufferHandlerException(string.Format(CultureInfo.InvariantCulture,
                        "Could not set the header value to an input column. Error was '{0}'",
                        ex.Message));
                }

                // A null value becomes an empty string, so every configured header is still sent.
                headers.Add(new Header(header.Name, value ?? string.Empty));
            }

            return headers;
        }

        private string ReplaceInputColumnValue(string value, IPipelineBufferWrapper buffer, bool urlEncode = false)
        {
            // Null or empty text is returned as is, with no token matching.
            if (string.IsNullOrEmpty(value))
            {
                return value;
            }

            // A token is {{#digits|name}}, where name allows letters, digits, whitespace and . - _
            // @ $ [ ]. Only the number is used for lookup. Example: "/orders/{{#2|Order Id}}" with
            // _bufferIndexes[2]=7 and column 7 holding "A B" becomes "/orders/A+B" when
            // URL-encoded.
            Regex regex = new Regex(@"\{\{#([0-9]+)\|([a-zA-Z0-9\.\-_@$\s\[\]]+)\}\}", RegexOptions.IgnoreCase);

            foreach (Match match in regex.Matches(value))
            {
                int index = Convert.ToInt32(match.Groups[1].Value, CultureInfo.InvariantCulture);

                if (_bufferIndexes.ContainsKey(index))
                {
                    int bufferIndex = _bufferIndexes[index];

                    // A null column value becomes an empty string, so its token is removed rather
                    // than left in the text.
                    object valueFromBuffer = GetValueFromBuffer(buffer, bufferIndex) ?? string.Empty;

                    string replacement = urlEncode ? HttpUtility.UrlEncode(valueFromBuffer.ToString()) : valueFromBuffer.ToString();

                    // The matched token and the replacement are both used as literal text. Every
                    // occurrence of the token is replaced, so a repeated token is filled in one
                    // pass.
                    value = value.Replace(match.Value, replacement);
                }
            }

            return value;
        }

        private static object GetValueFromBuffer(IPipelineBufferWrapper buffer, int index)
        {
            object value = null;
            // A value counts as missing whether the buffer flags it null or it holds DBNull.
            if (buffer.IsNull(index) || (buffer[index].Equals(DBNull.Value)))
            {
                return null;
            }

            value = buffer[index];
            // Non-blob values are returned as they are, and the caller turns them into text with
            // ToString.
            var blobCol = value as BlobColumn;
            if (blobCol == null)
                return value;

            switch (blobCol.ColumnInfo.DataType)
            {
                case DataType.DT_IMAGE:
                    // An image column is read in full and returned as Base64 text.
                    return Convert.ToBase64String(blobCol.GetBlobData(0, (int)blobCol.Length));
                case DataType.DT_TEXT:
                case DataType.DT_NTEXT:
                    // Text and ntext columns are read as a string.
                    return buffer.GetString(index);
                default:
                    // Any other long data type stops processing with an exception.
                    throw new Exception("Unhandled long data found in buffer.");
            }
        }
    }
}
