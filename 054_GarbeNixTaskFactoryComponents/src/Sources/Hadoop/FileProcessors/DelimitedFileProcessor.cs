using System;
using System.Globalization;
using System.IO;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.DelimitedFileReader;

namespace GarbeNix.TaskFactory.Components.Sources.Hadoop.FileProcessors
{
    /// <summary>
    /// Used to process a file that is delimited with the specified delimiter, quote, and row delimiter.  Each file is created into rows with the appropriate values for each column
    /// </summary>
    public class DelimitedFileProcessor
    {
        private readonly ColumnInfo[] _columns;
        private readonly char _columnDelimeter;
        private readonly char _rowDelimiter;
        private readonly char _quotedCharacter;
        private readonly bool _ignoreFirstLine;
        private CultureInfo _mCultureInfo = CultureInfo.CurrentCulture;

        /// <summary>
        /// Creates an instance of the <see cref="DelimitedFileProcessor"/>
        /// </summary>
        /// <param name="columns"></param>
        /// <param name="columnDelimeter"></param>
        /// <param name="rowDelimiter"></param>
        /// <param name="quotedCharacter"></param>
        /// <param name="ignoreFirstLine"></param>
        public DelimitedFileProcessor(ColumnInfo[] columns, char columnDelimeter, char rowDelimiter, char quotedCharacter, bool ignoreFirstLine)
        {
            _columns = columns;
            _columnDelimeter = columnDelimeter;
            _rowDelimiter = rowDelimiter;
            _quotedCharacter = quotedCharacter;
            _ignoreFirstLine = ignoreFirstLine;
        }

        /// <summary>
        /// Processes the file accordingly
        /// </summary>
        /// <param name="file"></param>
        /// <param name="buffer"></param>
        public void ProcessFile(Stream file, PipelineBuffer buffer)
        {
            // The reader is disposed at the end, and it wraps the StreamReader, so the caller's
            // stream may be closed with it.
            using (var reader = new DelimitedReader(new StreamReader(file), _ignoreFirstLine, _columnDelimeter, _rowDelimiter, _quotedCharacter))
            {
                try
                {
                    // A MalformedDelimitedException ends the whole file, not just that line; rows
                    // already added stay in the buffer.
                    while (reader.ReadNextRecord())
                        ProcessSingleLine(reader, buffer);
                }
                catch (MalformedDelimitedException)
                {
                    //A line that cannot be parsed ends the file and is passed on to the caller
                    throw;
                }
            }
        }

        private void ProcessSingleLine(DelimitedReader reader, PipelineBuffer buffer)
        {
            //A single line was parsed.  Each column takes the field at its Id, the packed data column index
            try
            {
                // The row is added before any value is set, so a conversion failure partway leaves
                // a row with only the earlier columns filled rather than dropping it.
                buffer.AddRow();
                for (var i = 0; i < _columns.Length; i++)
                    SetBufferValue(buffer, _columns[i], reader[_columns[i].Id]);
            }
            catch (Exception)
            {
                //Errors on a line are passed on to the caller
                throw;
            }
        }

        private void SetBufferValue(PipelineBuffer buffer, ColumnInfo column, string value)
        {
            var index = column.BufferIndex;
            switch (column.DataType)
            {
                case DataType.DT_I4:
                    // Integer, double and date conversions use the Culture property, so "1,5" is
                    // 1.5 only under a culture with a comma decimal separator.
                    buffer[index] = Convert.ToInt32(value, _mCultureInfo);
                    break;
                case DataType.DT_R8:
                    buffer[index] = Convert.ToDouble(value, _mCultureInfo);
                    break;
                case DataType.DT_R4:
                    buffer[index] = Convert.ToSingle(value, _mCultureInfo);
                    break;
                case DataType.DT_I1:
                    buffer[index] = Convert.ToSByte(value, _mCultureInfo);
                    break;
                case DataType.DT_I2:
                    buffer[index] = Convert.ToInt16(value, _mCultureInfo);
                    break;
                case DataType.DT_I8:
                    buffer[index] = Convert.ToInt64(value, _mCultureInfo);
                    break;
                case DataType.DT_UI1:
                    buffer[index] = Convert.ToByte(value, _mCultureInfo);
                    break;
                case DataType.DT_UI2:
                    buffer[index] = Convert.ToUInt16(value, _mCultureInfo);
                    break;
                case DataType.DT_UI4:
                    buffer[index] = Convert.ToUInt32(value, _mCultureInfo);
                    break;
                case DataType.DT_UI8:
                    buffer[index] = Convert.ToUInt64(value, _mCultureInfo);
                    break;
                case DataType.DT_BOOL:
                    // "1" is stored as true; any other value is true
                    // only for "true" in any case, so "yes" or "0" become false.
                    buffer[index] = value.Equals("1") ? (object)true : value.ToLower().Equals("true");
                    break;
                case DataType.DT_DECIMAL:
                case DataType.DT_NUMERIC:
                    // NumberStyles.Any accepts currency symbols, thousands separators and
                    // parentheses, so "(1,234.50)" parses as -1234.50 under en-US.
                    buffer[index] = decimal.Parse(value, NumberStyles.Any, _mCultureInfo);
                    break;
                case DataType.DT_DBDATE:
                case DataType.DT_DBTIMESTAMP:
                    buffer[index] = Convert.ToDateTime(value, _mCultureInfo);
                    break;
                case DataType.DT_BYTES:
                case DataType.DT_IMAGE:
                    buffer[index] = Convert.FromBase64String(value);
                    break;
                case DataType.DT_GUID:
                    buffer[index] = new Guid(value);
                    break;
                default:
                    // Values of any other type are written as the raw string, and text too long
                    // for the column raises an error.
                    try
                    {
                        buffer[index] = value;
                    }
                    catch (DoesNotFitBufferException)
                    {
                        //Text too long for the column is passed on to the caller
                        throw;
                    }
                    break;
            }
        }

        /// <summary>
        /// Gets or sets eh culture used to parse the input file
        /// </summary>
        public CultureInfo Culture
        {
            get { return _mCultureInfo; }
            set { _mCultureInfo = value; }
        }
    }
}
