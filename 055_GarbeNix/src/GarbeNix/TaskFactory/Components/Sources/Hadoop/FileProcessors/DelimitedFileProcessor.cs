using System;
using System.IO;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline;
using GarbeNix.TaskFactory.DelimitedFileReader;
using System.Globalization;

namespace GarbeNix.TaskFactory.Components.Sources.Hadoop.FileProcessors
{
    /// <summary>
    /// Reads delimited records from a stream and writes one pipeline row per record. Each column
    /// takes the field at its Id, the packed data column index, whatever the column order.
    /// </summary>
    public class DelimitedFileProcessor
    {
        private readonly ColumnInfo[] _columns;
        private readonly char _columnDelimeter;
        private readonly char _rowDelimiter;
        private readonly char _quotedCharacter;
        private readonly bool _hasHeaders;
        /// <summary>
        /// Defaults to the thread culture. For example, "1,5" parses as 1.5 only under a culture
        /// that uses a comma as the decimal separator.
        /// </summary>
        private CultureInfo _culture = CultureInfo.CurrentCulture;

        /// <summary>
        /// Creates a new DelimitedFileProcessor
        /// </summary>
        /// <param name="columns">The columns in the file being processed.</param>
        /// <param name="columnDelimeter">The delimiter used to separate columns/fields in the file.</param>
        /// <param name="rowDelimiter">The delimiter used to separate rows/rows in the file.</param>
        /// <param name="quotedCharacter">The quoted character.</param>
        /// <param name="ignoreFirstLine">Whether to ignore the first line of the file being processed.</param>
        public DelimitedFileProcessor(ColumnInfo[] columns, char columnDelimeter, char rowDelimiter, char quotedCharacter,
                                                                                                     bool ignoreFirstLine)
        {
            _columns = columns;
            _columnDelimeter = columnDelimeter;
            _rowDelimiter = rowDelimiter;
            _quotedCharacter = quotedCharacter;
            _hasHeaders = ignoreFirstLine;
        }

        /// <summary>
        /// Processes the given file
        /// </summary>
        /// <param name="file">The file to process</param>
        /// <param name="buffer">The pipline buffer the data will be processed into.</param>
        public void ProcessFile(Stream file, PipelineBuffer buffer)
        {
            using (var reader = new DelimitedReader(new StreamReader(file), _hasHeaders, _columnDelimeter, _rowDelimiter,
                                                                                                           _quotedCharacter))
            {
                try
                {
                    // A MalformedDelimitedException ends the whole loop and is passed to the
                    // caller. Rows before the bad record are kept.
                    while (reader.ReadNextRecord())
                    {
                        ProcessRow(reader, buffer);
                        
                    }
                }
                catch (MalformedDelimitedException)
                {
                    throw;
                }
            }
        }

        private void ProcessRow(DelimitedReader reader, PipelineBuffer buffer)
        {
            try
            {
                // The row is added before any field is filled. If a conversion throws partway
                // through, the error is passed to the caller.
                buffer.AddRow();

                for (var i = 0; i < _columns.Length; i++)
                {
                    PlaceValueInBuffer(buffer, _columns[i], reader[_columns[i].Id]);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        private void PlaceValueInBuffer(PipelineBuffer buffer, ColumnInfo column, string data)
        {
            var bufferIndex = column.BufferIndex;
            switch (column.DataType)
            {
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT:

                    try
                    {
                        // Text too long for the column fails the row instead of being dropped.
                        buffer[bufferIndex] = data;
                    }
                    catch (DoesNotFitBufferException)
                    {
                        throw;
                    }

                    return;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4:

                    buffer[bufferIndex] = (Convert.ToInt32(data, _culture));

                    return;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R8:
                    buffer[bufferIndex] = (Convert.ToDouble(data, _culture)); return;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R4:
                    buffer[bufferIndex] = (Convert.ToSingle(data, _culture)); return;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I1:
                    buffer[bufferIndex] = (Convert.ToSByte(data, _culture)); return;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I2:
                    buffer[bufferIndex] = (Convert.ToInt16(data, _culture)); return;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I8:
                    buffer[bufferIndex] = (Convert.ToInt64(data, _culture)); return;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI1:
                    buffer[bufferIndex] = (Convert.ToByte(data, _culture)); return;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI2:
                    buffer[bufferIndex] = (Convert.ToUInt16(data, _culture)); return;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI4:
                    buffer[bufferIndex] = (Convert.ToUInt32(data, _culture)); return;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI8:
                    buffer[bufferIndex] = (Convert.ToUInt64(data, _culture)); return;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL:
                    // "1" stores true, while anything else stores a bool, true only for
                    // "true" in any case. Values such as "yes" become false.
                    buffer[bufferIndex] = data.Equals("1") || data.ToLower().Equals("true"); return;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DECIMAL:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NUMERIC:
                    // NumberStyles.Any accepts currency symbols, thousands separators and
                    // exponents under the culture. For example, "$1,234.50" becomes 1234.50 under
                    // en-US.
                    buffer[bufferIndex] = (Decimal.Parse(data, NumberStyles.Any, _culture)); return;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BYTES:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE:
                    // Binary columns must hold base64 text. Invalid base64 throws, and the rest of
                    // that row is abandoned.
                    buffer[bufferIndex] = (Convert.FromBase64String(data)); return;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_GUID:
                    buffer[bufferIndex] = (new Guid(data)); return;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP:
                    buffer[bufferIndex] = (Convert.ToDateTime(data, _culture)); return;
                default:
                        try
                        {
                            buffer[bufferIndex] = (data);
                        }
                        catch (DoesNotFitBufferException)
                        {
                            throw;
                        }
                        return;
            }

        }

        public CultureInfo Culture
        {
            get { return _culture; }
            set { _culture = value; }
        }
    }
}
