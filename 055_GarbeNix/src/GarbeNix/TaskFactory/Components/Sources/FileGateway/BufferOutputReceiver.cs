/*
 * Turns each row read from a file, given as column-name/value pairs, into a row in an SSIS
 * pipeline buffer. Valid rows go to the main output buffer. Invalid rows, depending on the invalid
 * disposition, either fail the component, go to the invalid buffer or are dropped.
 * WriteDataToBuffer adds a row and walks the configured columns, and WriteColumnToBuffer converts
 * each value's string form to the column's DTS data type. A conversion failure is then handled by
 * the error disposition, and Close marks each supplied buffer at end of rowset once all rows are
 * delivered.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.FileGateway;
using GarbeNix.TaskFactory.FileGateway.OutputReceivers;

namespace GarbeNix.TaskFactory.Components.Sources.FileGateway
{
    public class BufferOutputReceiver : IOutputReceiver
    {
        private readonly IPipelineBufferWrapper _outputBuffer;
        /// <summary>
        /// The error and invalid buffers may be null, since the constructor checks only the output
        /// buffer and the columns.
        /// </summary>
        private readonly IPipelineBufferWrapper _errorBuffer;
        private readonly IPipelineBufferWrapper _invalidBuffer;

        /// <summary>
        /// Index of the error-description column in the error buffer, written only when a row is
        /// redirected.
        /// </summary>
        private readonly int _errorDescriptionBufferIndex;
        /// <summary>
        /// Output id passed to SetErrorInfo along with a redirected row.
        /// </summary>
        private readonly int _errorOutputId;

        private readonly DTSRowDisposition _errorDisposition;
        private readonly DTSRowDisposition _invalidDisposition;

        /// <summary>
        /// The columns decide which row keys are written; keys in a row with no matching column are
        /// ignored.
        /// </summary>
        private readonly IEnumerable<ColumnInfo> _columns;

        public BufferOutputReceiver(IPipelineBufferWrapper buffer, IPipelineBufferWrapper errorBuffer, IPipelineBufferWrapper invalidBuffer, int errorDescriptionBufferIndex, int errorOutputId, DTSRowDisposition errorDisposition, DTSRowDisposition invalidDisposition, IEnumerable<ColumnInfo> columns)
        {
            if (buffer == null)
                throw new ArgumentNullException("buffer");

            if (columns == null)
                throw new ArgumentNullException("columns");

            _outputBuffer = buffer;
            _invalidBuffer = invalidBuffer;
            _errorBuffer = errorBuffer;

            _errorDescriptionBufferIndex = errorDescriptionBufferIndex;
            _errorOutputId = errorOutputId;

            _errorDisposition = errorDisposition;
            _invalidDisposition = invalidDisposition;

            _columns = columns;
        }

        /// <summary>
        /// Received a row from the reader
        /// </summary>
        /// <param name="row">The row from the reader. Key is the column name, value is the value that was read from the reader</param>
        public void ReceiveValidRow(ICollection<KeyValuePair<string, object>> row)
        {
            WriteDataToBuffer(_outputBuffer, row);
        }

        /// <summary>
        /// Receives invalid rows that should be routed to the invalid output
        /// </summary>
        /// <param name="row">The rows</param>
        public void ReceiveInvalidRow(ICollection<KeyValuePair<string, object>> row)
        {
            // A fail disposition stops the component. Otherwise invalid rows are dropped when no
            // invalid output was supplied.
            if (_invalidDisposition == DTSRowDisposition.RD_FailComponent)
                throw new RowValidationFailedException(row);

            // Any disposition other than fail, including ignore, writes the row here when an
            // invalid buffer exists.
            if (_invalidBuffer != null)
                WriteDataToBuffer(_invalidBuffer, row);
        }

        /// <summary>
        /// Writes the data to a buffer
        /// </summary>
        /// <param name="buffer">The buffer to write to</param>
        /// <param name="row">The row of data</param>
        private void WriteDataToBuffer(IPipelineBufferWrapper buffer, ICollection<KeyValuePair<string, object>> row)
        {
            // The row is added before any column is converted, so a column that fails under the
            // ignore disposition simply gets no value written in an otherwise complete row.
            buffer.AddRow();

            foreach (var column in _columns)
            {
                // Linear lookup for each column, so a row of n pairs and m columns costs up to n*m
                // key comparisons; with duplicate keys the first match wins.
                var rowColumn = row.FirstOrDefault(r => r.Key == column.Name);

                // This might not be here if the user decided to say, remove a column...
                if (!rowColumn.Equals(default(KeyValuePair<string, object>)))
                {
                    // Every value is reduced to its string form and parsed again by column type,
                    // so an int 42 becomes "42" and then Convert.ToInt32 for a DT_I4 column; a
                    // null value stays null and is stored as NULL.
                    var columnValue = rowColumn.Value?.ToString();

                    try
                    {
                        WriteColumnToBuffer(buffer, column.DataType, column.BufferIndex, columnValue);
                    }
                    catch (Exception updatedException)
                    {
                        // The thrown message is kept unless the DoesNotFitBufferException case
                        // below replaces it with the column name and value.
                        var errorMessage = updatedException.Message;

                        if (updatedException is DoesNotFitBufferException)
                            errorMessage = string.Format("Column '{0}' could not fit data into buffer. Value was '{1}'",
                                column.Name, columnValue);

                        // The disposition is checked for each failing column; a redirect with no
                        // error buffer matches none of the branches, so the loop moves on to the
                        // next column, just as with ignore.
                        if (_errorDisposition == DTSRowDisposition.RD_IgnoreFailure)
                        {
                            // Ignore the current exception and move on to the next column
                            continue;
                        }
                        else if (_errorDisposition == DTSRowDisposition.RD_FailComponent)
                        {
                            // Blast up the exception. SSIS will fail the component
                            throw;
                        }
                        else if (_errorDisposition == DTSRowDisposition.RD_RedirectRow && _errorBuffer != null)
                        {
                            // Redirect the row, dude. This will be a row with limited columns, because
                            // we do not know what type each source row value has been cast to
                            buffer.RemoveRow();
                            // The partial row is removed from the target buffer first, so the
                            // failed row appears only in the error output.
                            _errorBuffer.AddRow();

                            _errorBuffer[_errorDescriptionBufferIndex] = errorMessage;
                            // The error code passed is the literal 1000, and the failing column's
                            // id identifies which column broke.
                            _errorBuffer.SetErrorInfo(_errorOutputId, 1000, column.Id);

                            // Returning skips the remaining columns, since the row has already
                            // left the target buffer.
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Indicates that no more rows can be written to the buffers
        /// </summary>
        public void Close()
        {
            // Null-conditional calls because the error and invalid buffers are optional; the
            // output buffer was checked non-null in the constructor.
            _errorBuffer?.SetEndOfRowset();
            _invalidBuffer?.SetEndOfRowset();

            _outputBuffer.SetEndOfRowset();
        }

        /// <summary>
        /// Parse failures such as FormatException or OverflowException are not caught here; they
        /// propagate to the catch in WriteDataToBuffer.
        /// </summary>
        private void WriteColumnToBuffer(IPipelineBufferWrapper buffer, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType dtsDataType, int bufferIndex, string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                // Null always becomes NULL, while an empty string becomes NULL for every type
                // except DT_STR and DT_WSTR, which keep it as an empty string; for example "" in a
                // DT_I4 column is stored as NULL instead of failing Convert.ToInt32.
                if (value == null ||
                    (dtsDataType != Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR &&
                    dtsDataType != Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR))
                {
                    buffer.SetNull(bufferIndex);
                    return;
                }
            }

            switch (dtsDataType)
            {
                // Blob Types
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT:
                    // ANSI text is stored in the column's code page.
                    buffer.AddBlobData(bufferIndex, Encoding.GetEncoding(buffer.GetColumnInfo(bufferIndex).CodePage).GetBytes(value));
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT:
                    // DT_NTEXT is stored as UTF-16 little-endian bytes via Encoding.Unicode.
                    buffer.AddBlobData(bufferIndex, Encoding.Unicode.GetBytes(value));
                    break;
                // Binary columns hold base64 text in the file.
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE:
                    buffer.AddBlobData(bufferIndex, Convert.FromBase64String(value));
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BYTES:
                    // DT_BYTES takes the decoded byte array directly rather than as blob data.
                    buffer[bufferIndex] = Convert.FromBase64String(value);
                    break;

                // Boolean
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL:
                    // Convert.ToBoolean accepts only "True" or "False" in any case, so "1" or
                    // "yes" throws a FormatException.
                    buffer[bufferIndex] = Convert.ToBoolean(value);
                    break;

                // Decimals
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_CY:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DECIMAL:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NUMERIC:
                    // All three types parse to System.Decimal using the current culture.
                    buffer[bufferIndex] = Convert.ToDecimal(value);
                    break;

                // Date Time
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP2:
                    buffer[bufferIndex] = Convert.ToDateTime(value);
                    break;

                // Date Time Offset
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMPOFFSET:
                    // The implicit DateTimeOffset conversion takes its offset from the DateTime's
                    // Kind, so an offset written in the text is not kept as written.
                    var theDate = (DateTimeOffset) Convert.ToDateTime(value);
                    buffer[bufferIndex] = theDate;
                    break;

                // Time
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME:
                    // Only this case parses with the invariant culture; "13:45:30" becomes a
                    // TimeSpan of 13 hours, 45 minutes and 30 seconds.
                    var timeValue = TimeSpan.Parse(value, System.Globalization.CultureInfo.InvariantCulture);
                    buffer[bufferIndex] = timeValue;
                    break;

                // GUID
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_GUID:
                    // The Guid constructor throws FormatException when the text is not in a
                    // recognised Guid format.
                    buffer[bufferIndex] = new Guid(value);
                    break;

                // Signed Integers
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I1:
                    // The integer cases throw OverflowException when out of range; for example
                    // "200" exceeds the DT_I1 maximum of 127.
                    buffer[bufferIndex] = Convert.ToSByte(value);
                    break;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I2:
                    buffer[bufferIndex] = Convert.ToInt16(value);
                    break;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4:
                    buffer[bufferIndex] = Convert.ToInt32(value);
                    break;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I8:
                    buffer[bufferIndex] = Convert.ToInt64(value);
                    break;

                // Floating Point
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R4:
                    buffer[bufferIndex] = Convert.ToSingle(value);
                    break;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R8:
                    buffer[bufferIndex] = Convert.ToDouble(value);
                    break;

                // Strings
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR:
                    // The value is already a string, so it is stored unchanged; an empty string
                    // reaches this case only for these two types.
                    buffer[bufferIndex] = Convert.ToString(value);
                    break;

                // Unsigned Integers
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI1:
                    buffer[bufferIndex] = Convert.ToByte(value);
                    break;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI2:
                    buffer[bufferIndex] = Convert.ToUInt16(value);
                    break;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI4:
                    buffer[bufferIndex] = Convert.ToUInt32(value);
                    break;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI8:
                    buffer[bufferIndex] = Convert.ToUInt64(value);
                    break;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NULL:
                    // DT_NULL columns are set to NULL whatever the text holds.
                    buffer.SetNull(bufferIndex);
                    break;

                default:
                    // Any other type receives the raw string, and the buffer decides whether to
                    // accept it.
                    buffer[bufferIndex] = value;
                    break;
            }
        }
    }
}
