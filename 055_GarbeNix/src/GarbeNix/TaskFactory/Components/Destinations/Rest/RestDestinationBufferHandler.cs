/*
 * Sends each row of an SSIS pipeline buffer to a REST endpoint. HandleBuffer fills the headers,
 * URL and body for the row by replacing {{#n|label}} placeholders with that row's column values.
 * It then calls the shared connection, repeating the call while the status is not in the valid
 * list. A successful row goes to the main output with the response. A failed row either fails the
 * component or goes to the error output, depending on the error row disposition. The cookie
 * container is copied into the connection before each call and read back after it, so cookies
 * carry on from call to call and from row to row.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SqlTypes;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.ConnectionManagers;
using GarbeNix.TaskFactory.ConnectionManagers.Enums;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using System.Globalization;
using System.Web;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Components.Destinations.Rest
{
    public class RestDestinationBufferHandler
    {
        public delegate void DebugInfoHandler(string message);

        private readonly string _baseEndpointUrl;
        private readonly string _basePostBody;
        /// <summary>
        /// Maps the number n in a {{#n|label}} placeholder to the buffer column index. A number
        /// missing from this map leaves its placeholder in the text unchanged.
        /// </summary>
        private readonly Dictionary<int, int> _bufferIndexes;
        private readonly IRestConnection _connection;
        private readonly string _contentType;
        private readonly int _errorOutputId;
        private readonly List<Header> _headers;
        private readonly WebRequestMethod _httpAction;
        private readonly int _numberOfRetries;
        /// <summary>
        /// Each optional output column index is checked against -1, and -1 means that column is
        /// absent.
        /// </summary>
        private readonly OutputBufferIndexes _outputBufferIndexes;
        private readonly int _outputId;
        /// <summary>
        /// Status codes that count as success. Both the retry loop and the choice of output test
        /// LastStatus against this list.
        /// </summary>
        private readonly int[] _validStatusCodes;
        private readonly DTSRowDisposition _erroRowDisposition;
        private CookieContainer _cookieContainer;
        private DebugInfoHandler _debugInfo;


        /// <summary>
        /// Rejects a null connection, buffer index map or status list, and rejects a null or empty
        /// URL. The headers list is looped over on every row, so it must not be null.
        /// </summary>
        public RestDestinationBufferHandler(IRestConnection connection, Dictionary<int, int> bufferIndexes, string baseEndpointUrl, List<Header> headers, string basePostBody, WebRequestMethod httpAction, string contentType, OutputBufferIndexes outputBufferIndexes, int outputId, int errorOutputId, int[] validStatusCodes, DTSRowDisposition erroRowDisposition, int numberOfRetries = 0)
        {
            if (connection == null)
            {
                throw new ArgumentNullException(nameof(connection));
            }
            if (bufferIndexes == null)
            {
                throw new ArgumentNullException(nameof(bufferIndexes));
            }
            if (validStatusCodes == null)
            {
                throw new ArgumentNullException(nameof(validStatusCodes));
            }
            if (string.IsNullOrEmpty(baseEndpointUrl))
            {
                throw new ArgumentNullException(nameof(baseEndpointUrl));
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

        /// <summary>
        /// Copied into the connection only when it is not null. It is then replaced with the
        /// connection's container after each call.
        /// </summary>
        public CookieContainer CookieContainer
        {
            get { return _cookieContainer; }
            set { _cookieContainer = value; }
        }

        public DebugInfoHandler DebugInfo
        {
            get { return _debugInfo; }
            set { _debugInfo = value; }
        }

        /// <summary>
        /// Works row by row, and each row sets the connection's Headers, CookieContainer and status
        /// before the next row starts.
        /// </summary>
        public void HandleBuffer(IPipelineBufferWrapper bufferWrapper)
        {
            if (bufferWrapper == null)
            {
                throw new ArgumentNullException(nameof(bufferWrapper));
            }

            while (bufferWrapper.NextRow())
            {

                // The headers are rebuilt for every row because their values may contain column
                // placeholders.
                _connection.Headers = GetHeaders(bufferWrapper);

                // Only the URL has its column values URL-encoded. The body takes them as they are.
                var url = ParseStringForInputColumns(_baseEndpointUrl, bufferWrapper, true);
                var postBody = ParseStringForInputColumns(_basePostBody, bufferWrapper);

                var numberOfAttempts = 0;

                string output;

                // The do-while always makes at least one call, and a valid status ends it at once.
                // Total calls are the larger of 1 and the retry count. With _numberOfRetries = 3
                // and every call failing, the counter goes 1, 2, 3 and the loop stops after the
                // third call.
                do
                {
                    if (CookieContainer != null)
                    {
                        _connection.CookieContainer = CookieContainer;
                    }

                    output = _connection.GetStringFromEndPoint(url, new List<EndpointParameterWithValue>(), _httpAction, postBody, _contentType);

                    // Reading the container back keeps any cookies the server set for the next
                    // call.
                    CookieContainer = _connection.CookieContainer;

                    if (_validStatusCodes.Contains(_connection.LastStatus))
                    {
                        break;
                    }

                    OnDebugInfo($"Failed to execute Rest Destination with url '{_connection.LastUrl}'. Error response code was '{_connection.LastStatus}' with error message '{_connection.LastStatusMessage}'. Will retry now if configured to retry.");
                    numberOfAttempts++;
                }
                while (numberOfAttempts < _numberOfRetries);
                
                // The loop can also stop by running out of attempts, so the last status is tested
                // again here to choose the output.
                if (!_validStatusCodes.Contains(_connection.LastStatus))
                {
                    RouteResultsToOuputBuffer(bufferWrapper, output);
                }
                else
                {
                    // A null response writes no data, but the row still goes to the main output.
                    if (output != null)
                    {
                        if (_outputBufferIndexes.ExecutionResultsIndex > -1)
                        {
                            // The response is stored as UTF-16 bytes through Encoding.Unicode.
                            bufferWrapper.AddBlobData(_outputBufferIndexes.ExecutionResultsIndex, Encoding.Unicode.GetBytes(output));
                        }
                    }
                    bufferWrapper.DirectRow(_outputId);
                }

            }
        }

        public void OnDebugInfo(string message)
        {
            _debugInfo?.Invoke(message);
        }

        /// <summary>
        /// Returns null for a null or DBNull column. DT_IMAGE blobs come back as Base64 text and
        /// DT_TEXT or DT_NTEXT blobs as a string. Any other blob type throws, and plain values are
        /// returned as they are.
        /// </summary>
        private static object GetValueFromBuffer(IPipelineBufferWrapper buffer, int index)
        {
            object val = null;
            if (buffer.IsNull(index) || buffer[index].Equals(DBNull.Value))
                return null;

            val = buffer[index];

            if (val is BlobColumn)
            {
                BlobColumn column = val as BlobColumn;

                switch (column.ColumnInfo.DataType)
                {
                    case DataType.DT_IMAGE:
                        return Convert.ToBase64String(column.GetBlobData(0, (int)column.Length));
                    case DataType.DT_NTEXT:
                    case DataType.DT_TEXT:
                        return buffer.GetString(index);
                    default:
                        throw new Exception("Unhandled long data found in buffer.");
                }
            }

            return val;
        }

        /// <summary>
        /// Any error while filling a header value is rethrown as
        /// RestDestinationBufferHandlerException, which keeps only the original message. A null
        /// header value becomes an empty string.
        /// </summary>
        private List<Header> GetHeaders(IPipelineBufferWrapper bufferWrapper)
        {
            var retval = new List<Header>();

            foreach (var header in _headers)
            {
                string tempHeaderVal;

                try
                {
                    // parse out any input column values passed to header values
                    tempHeaderVal = ParseStringForInputColumns(header.Value, bufferWrapper);
                }
                catch (Exception ex)
                {
                    throw new RestDestinationBufferHandlerException($"Could not set the header value to an input column. Error was '{ex.Message}'");
                }

                retval.Add(new Header(header.Name, tempHeaderVal ?? string.Empty));
            }

            return retval;
        }

        /// <summary>
        /// Only the fail and redirect dispositions act. For any other disposition the failed row is
        /// directed to neither output.
        /// </summary>
        private void RouteResultsToOuputBuffer(IPipelineBufferWrapper bufferWrapper, string output)
        {
            switch (_erroRowDisposition)
            {
                case DTSRowDisposition.RD_FailComponent:
                    throw new RestDestinationBufferHandlerException(
                        $"The REST endpoint failed with an invalid status of '{_connection.LastStatus}' and a status description of '{_connection.LastStatusMessage}'. The results retrieved from the server were '{output}'");
                case DTSRowDisposition.RD_RedirectRow:
                    SendExceptionRowToErrorOutput(bufferWrapper, output);
                    break;
            }
        }

        /// <summary>
        /// For example, with encode true, input '/api/{{#3|Customer Id}}', _bufferIndexes[3] = 5
        /// and buffer column 5 holding 'A B', the result is '/api/A+B'. A null or empty input comes
        /// back as it is.
        /// </summary>
        private string ParseStringForInputColumns(string input, IPipelineBufferWrapper bufferWrapper, bool encode = false)
        {
            if (string.IsNullOrEmpty(input))
            {
                return input;
            }

            int bufferIndex;

            // Group 1 holds the column number and group 2 holds the label. The label may use
            // letters, digits, whitespace and the characters . - _ @ $ [ ], and it plays no part
            // in the lookup.
            var regex = new Regex("\\{\\{#([0-9]+)\\|([a-zA-Z0-9\\.\\-_@$\\s\\[\\]]+)\\}\\}", RegexOptions.IgnoreCase);
            var matches = regex.Matches(input);
            foreach (Match m in matches)
            {
                var columnIndex = Convert.ToInt32(m.Groups[1].Value, CultureInfo.InvariantCulture);
                if (!_bufferIndexes.ContainsKey(columnIndex))
                {
                    continue;
                }

                bufferIndex = _bufferIndexes[columnIndex];

                // A null column value becomes an empty string, so the placeholder is removed from
                // the text.
                var value = GetValueFromBuffer(bufferWrapper, bufferIndex) ?? string.Empty;
                var retVal = encode ? HttpUtility.UrlEncode(value.ToString()) : value.ToString();
                // The matched text is replaced as literal text, so characters allowed in the
                // label, such as '$', '|', '.', '[' and ']', need no escaping.
                // The column value is used as the replacement as it is, so a '$' in the data is
                // kept as written.
                input = input.Replace(m.Value, retVal);
            }

            return input;
        }

        /// <summary>
        /// Fills the status code, status message and response columns that exist, then sends the
        /// row to the error output.
        /// </summary>
        private void SendExceptionRowToErrorOutput(IPipelineBufferWrapper bufferWrapper, string output)
        {
            if (_outputBufferIndexes.HttpErrorCodeIndex > -1)
            {
                bufferWrapper[_outputBufferIndexes.HttpErrorCodeIndex] = _connection.LastStatus;
            }

            if (_outputBufferIndexes.HttpErrorCodeDescriptionIndex > -1)
            {
                bufferWrapper[_outputBufferIndexes.HttpErrorCodeDescriptionIndex] = _connection.LastStatusMessage;
            }

            // An empty or null response leaves the response column unwritten.
            if (!string.IsNullOrEmpty(output))
            {
                if (_outputBufferIndexes.ErrorResponseIndex > -1)
                {
                    bufferWrapper.AddBlobData(_outputBufferIndexes.ErrorResponseIndex, Encoding.Unicode.GetBytes(output));
                }
            }

            bufferWrapper.DirectErrorRow(_errorOutputId, -1, 0);
        }
    }
}
