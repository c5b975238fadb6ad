using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.FileGateway;
using GarbeNix.TaskFactory.FileGateway.OutputReceivers;

namespace GarbeNix.TaskFactory.Components.Sources.FileGateway
{
    /// <summary>
    /// An output receiver which segregates valid and invalid rows while processing.  Also can handle outputing rows that have errors as errors rather than just pure column validation issues
    /// </summary>
    public class BufferOutputReceiver : IOutputReceiver
	{
	    private readonly IPipelineBufferWrapper _buffer;
		private readonly IPipelineBufferWrapper _invalidBuffer;
        private readonly IPipelineBufferWrapper _errorBuffer;
	    private readonly int _errorDescriptionBufferIndex;
		private readonly int _errorOutputId;
		private readonly DTSRowDisposition _errorDisposition;
		private readonly DTSRowDisposition _invalidDisposition;
		private readonly IEnumerable<ColumnInfo> _columns;

	    /// <summary>
	    /// Creates an instance of <see cref="BufferOutputReceiver"/>
	    /// </summary>
	    /// <param name="buffer"></param>
	    /// <param name="errorBuffer"></param>
	    /// <param name="invalidBuffer"></param>
        /// <param name="errorDescriptionBufferIndex"></param>
        /// <exception cref="ArgumentNullException"></exception>
	    /// <param name="errorOutputId"></param>
	    /// <param name="errorDisposition"></param>
	    /// <param name="invalidDisposition"></param>
	    /// <param name="columns"></param>
	    public BufferOutputReceiver(IPipelineBufferWrapper buffer, 
			IPipelineBufferWrapper errorBuffer,
			IPipelineBufferWrapper invalidBuffer,
			int errorDescriptionBufferIndex,
            int errorOutputId,
			DTSRowDisposition errorDisposition, 
			DTSRowDisposition invalidDisposition,
			IEnumerable<ColumnInfo> columns)
		{
			if (buffer == null) throw new ArgumentNullException("buffer");
			if (columns == null) throw new ArgumentNullException("columns");
			_buffer = buffer;
			_invalidBuffer = invalidBuffer;
			_errorBuffer = errorBuffer;
			_errorDescriptionBufferIndex = errorDescriptionBufferIndex;
			_errorOutputId = errorOutputId;
			_errorDisposition = errorDisposition;
			_invalidDisposition = invalidDisposition;
			_columns = columns;
		}

	    /// <summary>
	    /// Adds the set of fields to a buffer which represent a valid row of a file
	    /// </summary>
	    /// <param name="row"></param>
	    public void ReceiveValidRow(ICollection<KeyValuePair<string, object>> row)
	    {
		    AddRowToBuffer(_buffer, row);
	    }

	    /// <summary>
	    /// Adds the set of fields to a buffer which represent an invalid row of a file for the given column
	    /// </summary>
	    /// <param name="row"></param>
	    public void ReceiveInvalidRow(ICollection<KeyValuePair<string, object>> row)
	    {
		    if (_invalidDisposition == DTSRowDisposition.RD_FailComponent)
			    throw new RowValidationFailedException(row);
		    if (_invalidBuffer != null)
			    AddRowToBuffer(_invalidBuffer, row);
	    }

	    private void AddRowToBuffer(IPipelineBufferWrapper buffer, ICollection<KeyValuePair<string, object>> row)
	    {
		    buffer.AddRow();
		    foreach (var column in _columns)
		    {
			    // Columns are matched to fields by name; a column with no field in the row is left
			    // unset rather than set to null.
			    var fields = row.FirstOrDefault(x => x.Key == column.Name);
			    // A missing key yields the default pair, so a field whose key is null is also
			    // treated as missing.
			    if (fields.Equals(default(KeyValuePair<string, object>)))
				    continue;
			    else
			    {
				    var value = fields.Value == null ? null : fields.Value.ToString();
				    try
				    {
					    SetBufferData(buffer, column.DataType, column.BufferIndex, value);
				    }
				    catch (Exception ex)
				    {
					    var msg = ex.Message;
						// Only a buffer overflow gets a custom message naming the column and
						// value; other failures keep the exception's own message.
						if (ex is DoesNotFitBufferException)
							msg = string.Format("Column '{0}' could not fit data into buffer. Value was '{1}'", column.Name, value);
						//We just log the error and move on
						if (_errorDisposition == DTSRowDisposition.RD_IgnoreFailure)
						    continue;
						//We just throw the error
						if (_errorDisposition == DTSRowDisposition.RD_FailComponent)
						    throw;
						//We redirect the row to the error output
						if (_errorDisposition == DTSRowDisposition.RD_RedirectRow && _errorBuffer != null)
						{
							// The partly filled row is taken back off this buffer before the error
							// row is added, so one input row never appears in both outputs.
							buffer.RemoveRow();
							_errorBuffer.AddRow();
							_errorBuffer[_errorDescriptionBufferIndex] = msg;
                            // Only the description column and error info are set on the error row;
                            // the other column values are not copied into it.
                            _errorBuffer.SetErrorInfo(_errorOutputId, 1000, column.Id);
						    //Break is not necessary here because we're returning out of this function first
						    return;
						}
					}
			    }
		    }
	    }

	    /// <summary>
	    /// Closes the output and signals to the <see cref="PipelineBuffer"/> that no more rows will be coming so that processing may continue.  Also sets the end of the rowset for the invalid buffer if it exists
	    /// </summary>
	    public void Close()
	    {
		    // Every output must get end-of-rowset, or the rows downstream never complete; the main
		    // buffer is always closed last.
		    if (_errorBuffer != null)
				_errorBuffer.SetEndOfRowset();
            if (_invalidBuffer != null)
				_invalidBuffer.SetEndOfRowset();
		    _buffer.SetEndOfRowset();
	    }

	    private void SetBufferData(IPipelineBufferWrapper buffer, DataType dt, int bufferIndex, string value)
	    {
		    // An empty string becomes NULL for every type except string types, so "" stays an
		    // empty string only in DT_STR and DT_WSTR columns.
		    if (value == null || (value.Length == 0 && dt != DataType.DT_WSTR && dt != DataType.DT_STR))
			    buffer.SetNull(bufferIndex);
			else
		    switch (dt)
		    {
			    case DataType.DT_NULL:
				    buffer.SetNull(bufferIndex);
				    break;
			    case DataType.DT_BOOL:
				    // These conversions use the current thread culture, so numbers and dates
				    // depend on the machine's regional settings.
				    buffer[bufferIndex] = Convert.ToBoolean(value);
				    break;
			    case DataType.DT_CY:
			    case DataType.DT_DECIMAL:
			    case DataType.DT_NUMERIC:
				    buffer[bufferIndex] = Convert.ToDecimal(value);
				    break;
			    case DataType.DT_DATE:
				    buffer[bufferIndex] = Convert.ToDateTime(value);
				    break;
			    case DataType.DT_GUID:
				    buffer[bufferIndex] = new Guid(value);
				    break;
			    case DataType.DT_I1:
				    buffer[bufferIndex] = Convert.ToSByte(value);
				    break;
			    case DataType.DT_I2:
				    buffer[bufferIndex] = Convert.ToInt16(value);
				    break;
			    case DataType.DT_I4:
				    buffer[bufferIndex] = Convert.ToInt32(value);
				    break;
			    case DataType.DT_I8:
				    buffer[bufferIndex] = Convert.ToInt64(value);
				    break;
			    case DataType.DT_R4:
				    buffer[bufferIndex] = Convert.ToSingle(value);
				    break;
			    case DataType.DT_R8:
				    buffer[bufferIndex] = Convert.ToDouble(value);
				    break;
			    case DataType.DT_UI1:
				    buffer[bufferIndex] = Convert.ToByte(value);
				    break;
			    case DataType.DT_UI2:
				    buffer[bufferIndex] = Convert.ToUInt16(value);
				    break;
			    case DataType.DT_UI4:
				    buffer[bufferIndex] = Convert.ToUInt32(value);
				    break;
			    case DataType.DT_UI8:
				    buffer[bufferIndex] = Convert.ToUInt64(value);
				    break;
			    case DataType.DT_BYTES:
				    // Binary columns hold base64 text in the file.
				    buffer[bufferIndex] = Convert.FromBase64String(value);
				    break;
			    case DataType.DT_IMAGE:
				    buffer.AddBlobData(bufferIndex, Convert.FromBase64String(value));
				    break;
			    case DataType.DT_NTEXT:
				    buffer.AddBlobData(bufferIndex, Encoding.Unicode.GetBytes(value));
				    break;
			    case DataType.DT_TEXT:
				    // ANSI text is stored in the column's code page.
				    buffer.AddBlobData(bufferIndex, Encoding.GetEncoding(buffer.GetColumnInfo(bufferIndex).CodePage).GetBytes(value));
				    break;
			    case DataType.DT_DBDATE:
			    case DataType.DT_DBTIMESTAMP:
			    case DataType.DT_DBTIMESTAMP2:
				    buffer[bufferIndex] = Convert.ToDateTime(value);
				    break;
				case DataType.DT_DBTIMESTAMPOFFSET:
				    // The offset is taken from the local time zone, since the value first parses
				    // as a DateTime.
				    var o = (DateTimeOffset)Convert.ToDateTime(value);
				    buffer[bufferIndex] = o;
				    break;
				case DataType.DT_DBTIME:
					// Time values parse with the invariant culture, for example "13:45:30" or
					// "1.02:00:00" for one day and two hours.
					var ts = TimeSpan.Parse(value, CultureInfo.InvariantCulture);
				    buffer[bufferIndex] = ts;
				    break;
                case DataType.DT_STR:
                case DataType.DT_WSTR:
                    buffer[bufferIndex] = Convert.ToString(value);
                    break;
			    default:
				    buffer[bufferIndex] = value;
				    break;
		    }
	    }

	    
    }
}
