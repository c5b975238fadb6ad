using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using System.Text;
using BlobColumn = Microsoft.SqlServer.Dts.Pipeline.BlobColumn;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;

namespace GarbeNix.TaskFactory.Components.Destinations.OracleUpsert
{
    // This is the data reader to manage the records to insert/update/upsert/delete
    internal class OraclePipelineBufferBulkCopyReader : IDataReader
    {
        #region Variables
        // buffer for from input
        private PipelineBuffer _buffer;

        // contains all the methods for inserting
        private BulkCopyWrapper _bulkCopyWrapper;

        // Number of columns
        private int _columnCount;

        // columnd ids
        private string[] _columnIDs;

        // contains all the buffer columns
        private int[] _bufferColumns;
        private bool[] _isValueInt64;
        private Type[] _columnTypes;
        private int _bufferOutputId;
        private string _rowFlagColumn = string.Empty;
        private int _rowFlagColumnIndex = -1;
        private RowFlagColumnSettings _rowFlagColumnSettings;

        private const string CannotConvertColumnErrorMessage = "Cannot convert {0} to data type {1}";

        private int _errorDescriptionIndex = -1;

        #endregion Variables

        #region IDataReader Default Property Values

        public int Depth => 0;

        public bool IsClosed => false;

        /// <summary>
        /// This is the row count of the current buffer, not of rows written.
        /// </summary>
        public int RecordsAffected => _buffer.RowCount;


        #endregion

        #region Methods

        /// <summary>
        /// Used to determine if a specified column exists within the reader
        /// </summary>
        /// <param name="columnIndex">index to check</param>
        private void DoesColumnExist(int columnIndex)
        {
            if (columnIndex < 0 || columnIndex > _columnCount)
            {
                throw new
                    ApplicationException(string.Format("Column does not exist for index ({0})", columnIndex));
            }
        }

        /// <summary>
        /// common method to get the value of the column from the appropriate location
        /// </summary>
        private object GetColumnValue(int columnIndex)
        {
            var bufferColumnIndex = columnIndex;
            var dataType = _buffer.GetColumnInfo(bufferColumnIndex).DataType;
            // Long text and binary columns cannot be read as plain values, so they go through the
            // blob reader.
            if (dataType == DataType.DT_TEXT ||
                dataType == DataType.DT_NTEXT ||
                dataType == DataType.DT_IMAGE)
            {
                return GetValueFromBuffer(columnIndex);
            }
            // A null buffer value is returned as DBNull, as IDataReader expects.
            return _buffer[columnIndex] ?? DBNull.Value;
        }

        #endregion Methods

        #region IDataReader

        /// <summary>
        /// Close the reader
        /// </summary>
        public void Close()
        {
        }

        /// <summary>
        /// Public method to clean up resources.
        /// </summary>
        public void Dispose()
        {
            // Setting the wrapper to null makes a repeated Dispose do nothing.
            if (_bulkCopyWrapper != null)
            {
                _bulkCopyWrapper.Dispose();
                _bulkCopyWrapper = null;
            }
        }

        /// <summary>
        /// Get a value from the buffer at a specified index
        /// </summary>
        /// <param name="i">index of column</param>
        /// <returns></returns>
        public bool GetBoolean(int i)
        {
            DoesColumnExist(i);

            var bufferColumnIndex = _bufferColumns[i];
            if (_columnTypes[i] == typeof(int))
            {
                // An int column converts to true for any nonzero value.
                return _buffer.GetInt32(bufferColumnIndex) != 0;
            }
            return Convert.ToBoolean(GetColumnValue(bufferColumnIndex));
        }

        /// <summary>
        /// Get a value from the buffer at a specified index
        /// </summary>
        /// <param name="i">index of column</param>
        /// <returns></returns>
        public byte GetByte(int i)
        {
            DoesColumnExist(i);

            var bufferColumnIndex = _bufferColumns[i];
            if (_columnTypes[i] == typeof(byte))
            {
                return _buffer.GetByte(bufferColumnIndex);
            }
            return Convert.ToByte(GetColumnValue(bufferColumnIndex));
        }

        /// <summary>
        /// Reads a stream of bytes from the specified column offset into the buffer as an array, starting at the given buffer offset.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <param name="fieldOffset">The index within the field from which to begin the read operation.</param>
        /// <param name="buffer">The buffer into which to read the stream of bytes.</param>
        /// <param name="bufferoffset">The index for buffer to begin the read operation.</param>
        /// <param name="length">The maximum length to copy into the buffer.</param>
        /// <returns>Returns:  The actual number of bytes read.
        /// </returns>
        public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
        {
            DoesColumnExist(i);

            var bufferColumnIndex = _bufferColumns[i];
            if (_columnTypes[i] != typeof(byte[]))
            {
                throw new
                    ApplicationException(string.Format(CannotConvertColumnErrorMessage, _columnIDs[i], _columnTypes[i].ToString()));
            }
            // For long binary columns the copy is clipped to the room left in the caller's array.
            // For example, with 1000 bytes total, fieldOffset 200, an array of 512 and
            // bufferoffset 12, the room is 500 and the remainder is 800, so 500 bytes are copied.
            // The return value is always the total length, not the count copied.
            if (_isValueInt64[i])
            {
                var totalDataLength = _buffer.GetBlobLength(bufferColumnIndex);
                // A null array means the caller only asks for the length.
                if (buffer != null)
                {
                    long remainingLength = totalDataLength - fieldOffset;
                    int roomInBuffer = buffer.Length - bufferoffset;
                    if (remainingLength > roomInBuffer)
                    {
                        length = roomInBuffer;
                    }
                    else
                    {
                        length = Convert.ToInt32(remainingLength);
                    }
                    Array.Copy(_buffer.GetBlobData(bufferColumnIndex, Convert.ToInt32(fieldOffset), length), 0, buffer, bufferoffset, length);
                }
                return totalDataLength;
            }

            if (buffer != null)
            {
                Array.Copy(_buffer.GetBytes(bufferColumnIndex), fieldOffset, buffer, Convert.ToInt64(bufferoffset), Convert.ToInt64(length));
            }
            // For fixed binary columns the returned size is the declared maximum length, not the
            // length of the value.
            return Convert.ToInt64(_buffer.GetColumnInfo(bufferColumnIndex).MaxLength);
        }

        /// <summary>
        /// Reads the value at the given index as a character
        /// </summary>
        /// <param name="i">index of the column</param>
        /// <returns>character at the specified column</returns>
        public char GetChar(int i)
        {
            DoesColumnExist(i);

            var bufferColumnIndex = _bufferColumns[i];
            // Unsigned 16-bit columns are read as a UTF-16 code unit.
            if (_columnTypes[i] == typeof(ushort))
            {
                return ChrW(_buffer.GetUInt16(bufferColumnIndex));
            }
            return Convert.ToChar(GetColumnValue(bufferColumnIndex));
        }

        /// <summary>
        /// Codes from -32768 to 65535 are accepted. Masking with 0xFFFF maps negative codes onto
        /// the upper half, for example -1 becomes 0xFFFF.
        /// </summary>
        public static char ChrW(int charCode)
        {
            // Returns the character with the specified Unicode value
            if (charCode < -32768 || charCode > 65535)
                throw new ArgumentException("The character code is outside of the range that can be converted using ChrW.");
            return Convert.ToChar(charCode & 0xFFFF);
        }

        /// <summary>
        /// Get Value from the buffer
        /// </summary>
        /// <param name="index">index of the column to retrieve</param>
        /// <returns>value of the column at the buffer</returns>
        private object GetValueFromBuffer(int index)
        {
            BlobColumn blobColumn;
            object value = null;

            // Null long values come back as null, not DBNull.
            if (_buffer.IsNull(index) || _buffer[index].Equals(DBNull.Value))
            { return null; }

            value = _buffer[index];
            blobColumn = value as BlobColumn;
            if (blobColumn == null)
            {
                return value;
            }
            switch (blobColumn.ColumnInfo.DataType)
            {
                case DataType.DT_IMAGE:
                    // Image data is handed over as Base64 text.
                    return Convert.ToBase64String(blobColumn.GetBlobData(0, (int)blobColumn.Length));
                case DataType.DT_NTEXT:
                case DataType.DT_TEXT:
                    // Long text is read whole as a string.
                    return _buffer.GetString(index);
                default:
                    // Any other blob type is rejected rather than passed through.
                    throw new Exception("Unhandled long data found in buffer.");
            }
        }

        /// <summary>
        /// Reads a stream of characters from the specified column offset into the buffer as an array, starting at the given buffer offset.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <param name="fieldOffset">The index within the field from which to begin the read operation.</param>
        /// <param name="buffer">The buffer into which to read the stream of bytes.</param>
        /// <param name="bufferoffset">The index for buffer to begin the read operation.</param>
        /// <param name="length">The maximum length to copy into the buffer.</param>
        /// <returns>The actual number of characters read.</returns>
        public long GetChars(int i, long fieldOffset, char[] buffer, int bufferoffset, int length)
        {
            DoesColumnExist(i);

            var bufferColumnIndex = _bufferColumns[i];
            var dt = _buffer.GetColumnInfo(bufferColumnIndex).DataType;
            if (_columnTypes[i] != typeof(string) ||
                (dt != DataType.DT_NTEXT && dt != DataType.DT_TEXT))
            {
                throw new
                    ApplicationException(string.Format(CannotConvertColumnErrorMessage, _columnIDs[i], _columnTypes[i].ToString()));
            }
            var totalDataLength = _buffer.GetBlobLength(bufferColumnIndex);
            // NTEXT holds two bytes per character, while TEXT is counted as one byte per
            // character. For example, a 20-byte NTEXT value gives 10 characters.
            var multiplier = (DataType.DT_TEXT == dt ? 1 : 2);
            // An empty blob copies nothing and returns 0.
            if (buffer != null && totalDataLength > 0)
            {
                // This is the remaining characters after fieldOffset, clipped below to the free
                // room in the caller's array, as in GetBytes.
                long remainingLength = totalDataLength / Convert.ToInt64(multiplier) - fieldOffset;
                int roomInBuffer = buffer.Length - bufferoffset;
                if (remainingLength > roomInBuffer)
                {
                    length = roomInBuffer;
                }
                else
                {
                    length = Convert.ToInt32(remainingLength);
                }
                // Character offsets and counts are scaled to byte positions within the blob. For
                // example, NTEXT offset 5 and length 3 read bytes 10 to 15.
                var data = _buffer.GetBlobData(bufferColumnIndex, Convert.ToInt32(fieldOffset) * multiplier, length * multiplier);

                switch
                    (
                    dt
                    )
                {
                    case DataType.DT_TEXT:
                        Encoding encoding;
                        try
                        {
                            // TEXT bytes are decoded with the column's own code page. A code page
                            // the runtime does not know is reported as an ApplicationException
                            // with the column id.
                            encoding = Encoding.GetEncoding(_buffer.GetColumnInfo(bufferColumnIndex).CodePage);
                        }
                        catch (NotSupportedException)
                        {
                            throw new ApplicationException(string.Format("Could not get code page for column id '{0}' in code page {1}.", _columnIDs[i], _buffer.GetColumnInfo(bufferColumnIndex).CodePage));
                        }
                        Array.Copy(encoding.GetChars(data), 0, buffer, bufferoffset, length);
                        break;

                    case DataType.DT_NTEXT:
                        Array.Copy(Encoding.Unicode.GetChars(data), 0, buffer, bufferoffset, length);
                        break;
                }
            }
            // The result is the total length in characters, whatever was copied.
            return (totalDataLength / Convert.ToInt64(multiplier));
        }

        /// <summary>
        /// When overridden in a derived class, returns an <see cref="T:System.Data.IDataReader"/> for the specified column ordinal.
        /// </summary>
        /// <param name="i">The index.</param>
        /// <returns></returns>
        public IDataReader GetData(int i)
        {
            return null;
        }

        /// <summary>
        /// Get the type of column as a string value
        /// </summary>
        /// <param name="i">index</param>
        /// <returns>String representation of the data type at the column index</returns>
        public string GetDataTypeName(int i)
        {
            DoesColumnExist(i);
            return _columnTypes[i].ToString();
        }

        /// <summary>
        /// Get a value from the buffer at a specified index
        /// </summary>
        /// <param name="i">index of column</param>
        /// <returns></returns>
        public DateTime GetDateTime(int i)
        {
            DoesColumnExist(i);

            var bufferColumnIndex = _bufferColumns[i];
            if (_columnTypes[i] == typeof(DateTime))
            {
                return _buffer.GetDateTime(bufferColumnIndex);
            }
            return Convert.ToDateTime(GetColumnValue(bufferColumnIndex));
        }

        /// <summary>
        /// Get a value from the buffer at a specified index
        /// </summary>
        /// <param name="i">index of column</param>
        /// <returns></returns>
        public decimal GetDecimal(int i)
        {
            DoesColumnExist(i);

            var bufferColumnIndex = _bufferColumns[i];
            if (_columnTypes[i] == typeof(decimal))
            {
                return _buffer.GetDecimal(bufferColumnIndex);
            }
            return Convert.ToDecimal(GetColumnValue(bufferColumnIndex));
        }

        /// <summary>
        /// Get a value from the buffer at a specified index
        /// </summary>
        /// <param name="i">index of column</param>
        /// <returns></returns>
        public double GetDouble(int i)
        {
            DoesColumnExist(i);

            var bufferColumnIndex = _bufferColumns[i];
            if (_columnTypes[i] == typeof(double))
            {
                return _buffer.GetDouble(bufferColumnIndex);
            }
            return Convert.ToDouble(GetColumnValue(bufferColumnIndex));
        }

        /// <summary>
        /// Get the data type of the column at index i
        /// </summary>
        /// <param name="i">index position</param>
        /// <returns>the type of the column at index i</returns>
        public Type GetFieldType(int i)
        {
            DoesColumnExist(i);
            return _columnTypes[i];
        }

        /// <summary>
        /// Get a value from the buffer at a specified index
        /// </summary>
        /// <param name="i">index of column</param>
        /// <returns></returns>
        public float GetFloat(int i)
        {
            DoesColumnExist(i);
            var bufferColumnIndex = _bufferColumns[i];
            if (_columnTypes[i] == typeof(float))
            {
                return _buffer.GetSingle(bufferColumnIndex);
            }
            return Convert.ToSingle(GetColumnValue(bufferColumnIndex));
        }

        /// <summary>
        /// Get a value from the buffer at a specified index
        /// </summary>
        /// <param name="i">index of column</param>
        /// <returns></returns>
        public Guid GetGuid(int i)
        {
            DoesColumnExist(i);

            var bufferColumnIndex = _bufferColumns[i];
            // Guid values are only given for columns typed as Guid. No conversion is tried.
            if (_columnTypes[i] != typeof(Guid))
            {
                throw new
                    ApplicationException(string.Format(CannotConvertColumnErrorMessage, _columnIDs[i], _columnTypes[i].ToString()));
            }

            return (Guid)GetColumnValue(bufferColumnIndex);
        }

        /// <summary>
        /// Get a value from the buffer at a specified index
        /// </summary>
        /// <param name="i">index of column</param>
        /// <returns></returns>
        public short GetInt16(int i)
        {
            DoesColumnExist(i);

            var bufferColumnIndex = _bufferColumns[i];
            if (_columnTypes[i] == typeof(Int16))
            {
                return _buffer.GetInt16(bufferColumnIndex);
            }
            return Convert.ToInt16(GetColumnValue(bufferColumnIndex));
        }

        /// <summary>
        /// Get a value from the buffer at a specified index
        /// </summary>
        /// <param name="i">index of column</param>
        /// <returns></returns>
        public int GetInt32(int i)
        {
            DoesColumnExist(i);

            var bufferColumnIndex = _bufferColumns[i];
            if (_columnTypes[i] == typeof(int))
            {
                return _buffer.GetInt32(bufferColumnIndex);
            }
            return Convert.ToInt32(GetColumnValue(bufferColumnIndex));
        }

        /// <summary>
        /// Get a value from the buffer at a specified index
        /// </summary>
        /// <param name="i">index of column</param>
        /// <returns></returns>
        public long GetInt64(int i)
        {
            DoesColumnExist(i);

            var bufferColumnIndex = _bufferColumns[i];
            if (_columnTypes[i] == typeof(Int64))
            {
                return _buffer.GetInt64(bufferColumnIndex);
            }
            return Convert.ToInt64(GetColumnValue(bufferColumnIndex));
        }

        /// <summary>
        /// Get the column name for the column at index i
        /// </summary>
        /// <param name="i">index of the column</param>
        /// <returns>Name of the column </returns>
        public string GetName(int i)
        {
            DoesColumnExist(i);
            return string.Empty;
        }

        /// <summary>
        /// Gets the column ordinal, given the name of the column.
        /// </summary>
        /// <param name="name">The name of the column</param>
        /// <returns>The zero-based column ordinal.</returns>
        public int GetOrdinal(string name)
        {
            return 0;
        }

        /// <summary>
        /// Returns a <see cref="T:System.Data.DataTable"/> that describes the column metadata of the <see cref="T:System.Data.IDataReader"/>.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.Data.DataTable"/> that describes the column metadata.
        /// </returns>
        /// <exception cref="T:System.InvalidOperationException">
        /// The <see cref="T:System.Data.IDataReader"/> is closed. 
        /// </exception>
        public DataTable GetSchemaTable()
        {
            return null;
        }

        /// <summary>
        /// Get a value from the buffer at a specified index
        /// </summary>
        /// <param name="i">index of column</param>
        /// <returns></returns>
        public string GetString(int i)
        {
            DoesColumnExist(i);

            var bufferColumnIndex = _bufferColumns[i];
            if (_columnTypes[i] == typeof(string))
            {
                return _buffer.GetString(bufferColumnIndex);
            }
            return Convert.ToString(GetColumnValue(bufferColumnIndex));
        }

        /// <summary>
        /// Get a value from the buffer at a specified index
        /// </summary>
        /// <param name="i">index of column</param>
        /// <returns></returns>
        public object GetValue(int i)
        {
            DoesColumnExist(i);
            var bufferColumnIndex = _bufferColumns[i];
            return GetColumnValue(bufferColumnIndex);
        }

        /// <summary>
        /// Populates an array of objects with the column values of the current row.
        /// </summary>
        /// <param name="values">values of the current row</param>
        /// <returns>Values of the Current row</returns>
        public int GetValues(object[] values)
        {
            // Only the smaller of the array length and the column count is filled. For example, a
            // 10-slot array and 6 columns fill slots 0 to 5 and return 6.
            var startIndex = values.Length;
            if (startIndex > _columnCount) startIndex = _columnCount;
            for (var i = 0; i <= startIndex - 1; i++)
            {
                var bufferColumn = _bufferColumns[i];
                values[i] = GetColumnValue(bufferColumn);
            }
            return startIndex;
        }

        /// <summary>
        /// Prepares the bulk copy and the column mappings for the destination
        /// </summary>
        /// <param name="destination">the destination component</param>
        /// <param name="mappedColumnProperty">name of the custom property that marks a mapped column</param>
        /// <param name="rowFlagColumnSettings">settings of the row flag column</param>
        /// <param name="errorRowDescriptionIndex">buffer index of the error description column</param>
        public void Initialize(OracleUpsertDestination destination, string mappedColumnProperty,
            RowFlagColumnSettings rowFlagColumnSettings = null, int errorRowDescriptionIndex = -1)
        {
            var extPipelineDest = destination as IExtendedPipelineComponent;

            _errorDescriptionIndex = errorRowDescriptionIndex;
            _bulkCopyWrapper = new BulkCopyWrapper(destination.Connection);
            _bulkCopyWrapper.DestinationTableName = extPipelineDest.TempTableName;
            // A timeout of zero is replaced by 600000, so zero never means an unlimited wait here.
            _bulkCopyWrapper.BulkCopyTimeout = destination.Timeout == 0 ? 600000 : destination.Timeout;
            _bulkCopyWrapper.BatchSize = destination.BatchSize;

            var input = destination.ComponentMetaData.InputCollection[0];
            // Column order in the reader follows the mapped input columns, and bulk copy mappings
            // use these ordinals.
            IList<IDTSInputColumn100> inputColumns = GetMappedInputColumns(input.InputColumnCollection, mappedColumnProperty);
            _columnCount = inputColumns.Count;

            // A value of 1 makes the loop below cover every slot. It becomes 2 when one extra slot
            // is reserved at the end for a flag column that is not among the mapped columns.
            var extraColumnAdjustment = 1;
            var rowFlagColumnExist = false;

            if (rowFlagColumnSettings != null)
            {
                _rowFlagColumnSettings = rowFlagColumnSettings;
                _rowFlagColumn = rowFlagColumnSettings.RowFlagColumn;

                //make sure the flag column is not one of the mapped columns
                foreach (IDTSInputColumn100 col in inputColumns)
                {
                    if (col.Name == rowFlagColumnSettings.RowFlagColumn)
                    {
                        rowFlagColumnExist = true;
                        break;
                    }
                }
                if (!rowFlagColumnExist)
                {
                    _columnCount++;
                    extraColumnAdjustment = 2;
                }
            }

            _bufferColumns = new int[_columnCount];
            _columnTypes = new Type[_columnCount];
            _isValueInt64 = new bool[_columnCount];
            _columnIDs = new string[_columnCount];

            var i = 0;
            // Mapped columns take slots 0 to _columnCount - extraColumnAdjustment. When the flag
            // column was appended, the last slot stays free and i ends pointing at it. For
            // example, with 5 mapped columns and no flag among them, _columnCount is 6 and the
            // adjustment is 2. The loop fills 0 to 4 and leaves i at 5 for the flag column.
            for (i = 0; i <= _columnCount - extraColumnAdjustment; i++)
            {
                var col = inputColumns[i];
                _columnIDs[i] = col.IdentificationString;
                _bulkCopyWrapper.AddColumnMapping(i, input.ExternalMetadataColumnCollection.GetObjectByID(col.ExternalMetadataColumnID).Name);
                var dataType = col.DataType;
                bool blobLength = false;
                var managedType = extPipelineDest.ConvertBufferDataTypeToFitManaged(dataType, ref blobLength);
                _columnTypes[i] = extPipelineDest.BufferTypeToDataRecordType(managedType);
                _isValueInt64[i] = blobLength;

                if (destination.BufferManager != null)
                {
                    _bufferColumns[i] = destination.BufferManager.FindColumnByLineageID(input.Buffer, col.LineageID);

                    // This match ignores case, so a mapped column whose name differs from the flag
                    // setting only in case still becomes the flag column. The membership check
                    // above uses an exact match.
                    if (string.Compare(_rowFlagColumn, col.Name, true, System.Globalization.CultureInfo.CurrentCulture) == 0)
                    {
                        _rowFlagColumnIndex = _bufferColumns[i];
                    }
                }
            }

            if (!rowFlagColumnExist && (rowFlagColumnSettings != null))
            {
                //add the rowflagcolumn in manually
                IDTSInputColumn100 rowFlagDataColumn = null;
                foreach (IDTSInputColumn100 inputCol in input.InputColumnCollection)
                {
                    if (inputCol.Name ==
                        rowFlagColumnSettings.RowFlagColumn)
                    {
                        rowFlagDataColumn = inputCol;
                        break;
                    }
                }
                // The flag column must exist among the input columns even when it is not mapped.
                // Otherwise setup fails here.
                if (rowFlagDataColumn == null)
                {
                    throw new Exception("Could not find the flag column in the source columns. Column name is '" +
                                        rowFlagColumnSettings.RowFlagColumn + "'");
                }


                // Here i is the reserved last slot left over by the loop above, so the flag column
                // always comes last in the reader.
                _columnIDs[i] = rowFlagDataColumn.IdentificationString;
                // The flag column is mapped by its own name, not by an external metadata column,
                // so the staging table must have a column with that name.
                _bulkCopyWrapper.AddColumnMapping(i, rowFlagColumnSettings.RowFlagColumn);
                var dataType = rowFlagDataColumn.DataType;
                bool blobLength = false;
                var managedType = extPipelineDest.ConvertBufferDataTypeToFitManaged(dataType, ref blobLength);
                _columnTypes[i] = extPipelineDest.BufferTypeToDataRecordType(managedType);
                _isValueInt64[i] = blobLength;

                if (destination.BufferManager != null)
                {
                    _bufferColumns[i] = destination.BufferManager.FindColumnByLineageID(input.Buffer, rowFlagDataColumn.LineageID);

                    _rowFlagColumnIndex = _bufferColumns[i];
                }
            }
        }

        /// <summary>
        /// Gets a list of all input columns that are mapped
        /// </summary>
        /// <param name="inputColumns">list of all input columns</param>
        /// <param name="mappedColumnProperty">name of the custom property that marks a mapped column</param>
        /// <returns>list of input columns that are mapped (marked as used)</returns>
        private List<IDTSInputColumn100> GetMappedInputColumns(IDTSInputColumnCollection100 inputColumns, string mappedColumnProperty)
        {
            var list = new List<IDTSInputColumn100>();
            foreach (IDTSInputColumn100 col in inputColumns)
            {
                try
                {
                    // The property indexer throws when the column lacks the property. The catch
                    // turns that into "not mapped", so only marked columns are returned, in input
                    // order.
                    var prop = col.CustomPropertyCollection[mappedColumnProperty];
                    list.Add(col);
                }
                catch
                {
                    //Not mapped
                }
            }
            return list;
        }

        /// <summary>
        /// Gets a value indicating whether the column contains non-existent or missing values.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// true if the specified column value is equivalent to <see cref="T:System.DBNull"/>; otherwise false.
        /// </returns>
        public bool IsDBNull(int i)
        {
            DoesColumnExist(i);
            var bufferColumnIndex = _bufferColumns[i];
            // Nullness is read straight from the buffer, so long columns report null here without
            // being loaded.
            return _buffer.IsNull(bufferColumnIndex);
        }

        /// <summary>
        /// Advances the data reader to the next result, when reading the results of batch Transact-SQL statements.
        /// </summary>
        /// <returns>
        /// true if there are more rows; otherwise false.
        /// </returns>
        public bool NextResult()
        {
            return false;
        }

        /// <summary>
        /// Run the insert
        /// </summary>
        /// <param name="buffer">buffer that contains the values to insert</param>
        /// <param name="bufferOutputId">whether this is a success or failure output</param>
        public void Run(PipelineBuffer buffer, int bufferOutputId = 0)
        {
            _bufferOutputId = bufferOutputId;
            _buffer = buffer;
            // WriteToServer pulls rows by calling Read and the getters on this reader. That is why
            // the buffer and output id must be set before the call.
            _bulkCopyWrapper.WriteToServer(this);
        }

        /// <summary>
        /// Read each item in the buffer.
        /// </summary>
        /// <returns>true if another row exists; otherwise false</returns>
        public bool Read()
        {
            var rowExists = false;

            // Once the buffer reports end of rowset, Read returns false without calling NextRow
            // again.
            if (!_buffer.EndOfRowset)
            {
                rowExists = _buffer.NextRow(); 
                // Error routing only applies when an error output id above zero was passed. Rows
                // then still go to the bulk copy unless redirected below.
                if (_bufferOutputId > 0 & rowExists)
                {
                    if (_rowFlagColumnIndex > -1)
                    {
                        // Flag values are compared as strings. An update row without keys is sent
                        // to the error output with code 1000, and the flag column is named as the
                        // failing column.
                        if (_buffer[_rowFlagColumnIndex].ToString() == _rowFlagColumnSettings.UpdateValue && !_rowFlagColumnSettings.IsKeyDefined)
                        {
                            if (_errorDescriptionIndex > -1)
                            {
                                _buffer[_errorDescriptionIndex] = "An update was detected and no keys are defined for this update action to occur. You must define keys in the Upsert.";
                            }
                            _buffer.DirectErrorRow(_bufferOutputId, 1000, _rowFlagColumnIndex);
                        }
                        // This check is independent of the update check, and a keyless delete row
                        // gets code 1100. Each check writes its message into the description
                        // column only when that column exists.
                        if (_buffer[_rowFlagColumnIndex].ToString() == _rowFlagColumnSettings.DeleteValue && !_rowFlagColumnSettings.IsKeyDefined)
                        {
                            if (_errorDescriptionIndex > -1)
                            {
                                _buffer[_errorDescriptionIndex] = "A delete was detected and no keys are defined for this delete action to occur. You must define keys in the Upsert.";
                            }
                            _buffer.DirectErrorRow(_bufferOutputId, 1100, _rowFlagColumnIndex);
                        }

                        // Rows whose flag equals the reject value are directed to the output id.
                        // Without a flag column every row is directed there.
                        if (_buffer[_rowFlagColumnIndex].ToString() ==
                            _rowFlagColumnSettings.RejectValue)
                            _buffer.DirectRow(_bufferOutputId);
                    }
                    else
                    {
                        _buffer.DirectRow(_bufferOutputId);
                    }
                }
            }


            return rowExists;
        }

        /// <summary>
        /// Gets the column located at the specified index.
        /// </summary>
        /// <value></value>
        public object this[int i]
        {
            get
            {
                DoesColumnExist(i);
                var bufferColumnIndex = _bufferColumns[i];
                return GetColumnValue(bufferColumnIndex);
            }
        }

        /// <summary>
        /// This returns null. There is no implmentation required.
        /// </summary>
        public object this[string name]
        {
            get
            {
                return null;
            }
        }

        public int FieldCount { get { return _columnCount; } }

        #endregion IDataReader
    }
}
