/*
 * Presents the rows of a pipeline buffer as an IDataReader so that an Oracle bulk-copy wrapper can
 * stream them into the destination's temporary table. Initialize must run first: it creates the
 * bulk-copy wrapper and fills parallel per-field arrays (names, buffer indexes, managed types, LOB
 * flags), together with column mappings, from the input columns that carry a given custom
 * property. When the flag column is not among those columns, Initialize appends it as the last
 * field. SetBuffer stores a buffer and hands this reader to the wrapper's WriteToServer, which
 * pulls rows through Read and values through the getters. Read also directs each row to an output
 * or an error output according to the flag column's value.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Text;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components;
using GarbeNix.TaskFactory.Components.Destinations.OracleUpsert;

namespace InputCaching
{
    /// <summary>
    /// Reader to be used as source of data to bulk copy.
    /// </summary>
    class PipelineBufferDataReader : IDataReader
    {
        #region Private Fields

        /// <summary>
        /// The buffer being bulk copied.
        /// </summary>
        private PipelineBuffer m_CurrentBuffer;
        /// <summary>
        /// Reference to destination adapter.
        /// </summary>
        private OracleBulkCopyWrapper m_DestAdapter = null;
        /// <summary>
        /// Number of fields exposed to the bulk copy, including the flag column when Initialize
        /// appends it as the last field; IndexCheck accepts 0 to this value minus one.
        /// </summary>
        private int m_FieldCount;
        /// <summary>
        /// Column names associated with fields in each row.
        /// </summary>
        private string[] m_ColumnNames;
        /// <summary>
        /// Buffer column indexes corresponding to each field.
        /// </summary>
        private int[] m_ColumnIndexes;
        /// <summary>
        /// Whether each buffer column is a LOB column
        /// </summary>
        private bool[] m_ColumnIsLarge;
        /// <summary>
        /// Type of each field.
        /// </summary>
        private Type[] m_ColumnDataRecordTypes;
        /// <summary>
        /// Output the rows are directed to. Zero disables row direction.
        /// </summary>
        private int m_RowsToProcess;
        /// <summary>
        /// Name of the flag column, taken from the options key; Initialize matches it
        /// case-insensitively against column names to find m_FlagColumnID.
        /// </summary>
        private string m_FlagColumn = string.Empty;
        /// <summary>
        /// Buffer index of the flag column; -1 means none was found, and Read then directs every
        /// row without looking at a flag.
        /// </summary>
        private int m_FlagColumnID = -1;
        /// <summary>
        /// Supplies the key, the three flag values (Prefix for updates, Format for deletes, Suffix
        /// for direct rows) and the IsEnabled switch that Read compares against.
        /// </summary>
        private FormatOptions m_System;
        private const string c_TypeMismatch = "Cannot convert {0} to data type {1}";
        /// <summary>
        /// Buffer index that receives an error message before a row is sent to the error output; -1
        /// skips writing the message.
        /// </summary>
        private int m_errorLineageID = -1;
        #endregion

        #region IDataReader Methods

        /// <summary>
        /// Guards every public field accessor, so an out-of-range field number fails with a message
        /// naming the index instead of an array error.
        /// </summary>
        private void IndexCheck(int i)
        {
            if ((i < 0) || (i >= m_FieldCount))
            {
                throw new ApplicationException(string.Format("Column does not exist for index ({0})", i));
            }
        }

        /// <summary>
        /// Takes a buffer column index, not a field number, so callers translate through
        /// m_ColumnIndexes first. Image and text columns go through the LOB path. Any other value
        /// is returned as stored, with a null becoming DBNull.Value.
        /// </summary>
        private object GetConvertedValue(int index)
        {
            DataType dataType = m_CurrentBuffer.GetColumnInfo(index).DataType;

            // Check large data colummns first
            if (DataType.DT_IMAGE == dataType || DataType.DT_TEXT == dataType || DataType.DT_NTEXT == dataType)
            {
                return GetValueFromLobColumn(index);
            }

            // For all others yield the value if not null
            return m_CurrentBuffer[index] ?? DBNull.Value;
        }

        /// <summary>
        /// This gets the value from a LOB Column
        /// </summary>
        /// <param name="index">The index to use to retrieve value</param>
        /// <returns>Column value object</returns>
        private object GetValueFromLobColumn(int index)
        {
            object colValue = null;
            // A null LOB yields plain null here, not DBNull.Value as the non-LOB path returns.
            if (m_CurrentBuffer.IsNull(index) || m_CurrentBuffer[index].Equals(DBNull.Value))
            {
                return null;
            }
            colValue = m_CurrentBuffer[index];
            // A value that is not a BlobColumn is returned unchanged.
            BlobColumn blbColumn = colValue as BlobColumn;
            if (blbColumn == null)
            {
                return (colValue);
            }

            BufferColumn colInfo = blbColumn.ColumnInfo;

            switch (colInfo.DataType)
            {
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE:
                    // Image data is returned as a Base64 string of the whole blob, read from
                    // offset zero for its full length.
                    colValue = Convert.ToBase64String(blbColumn.GetBlobData(0, (int) blbColumn.Length));
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT:
                    // Text and ntext blobs are read back as a single string through the buffer's
                    // string getter.
                    colValue = m_CurrentBuffer.GetString(index);
                    break;
                default:
                    throw new Exception("Unhandled long data found in buffer.");
            }

            return (colValue);
        }

        /// <summary>
        /// A field typed as int is treated as a flag, so any nonzero value is true. Other types go
        /// through Convert.ToBoolean on the converted value.
        /// </summary>
        public bool GetBoolean(int i)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];

            if (m_ColumnDataRecordTypes[i] == typeof (int))
                return m_CurrentBuffer.GetInt32(colIndex) != 0;
            else
                return Convert.ToBoolean(GetConvertedValue(colIndex));
        }

        public byte GetByte(int i)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];

            if (m_ColumnDataRecordTypes[i] == typeof (byte))
                return m_CurrentBuffer.GetByte(colIndex);
            else
                return Convert.ToByte(GetConvertedValue(colIndex));
        }

        /// <summary>
        /// Only byte-array fields are allowed. For LOB fields the return value is the total blob
        /// length, so a call with a null buffer can be used to size a buffer.
        /// </summary>
        public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];

            if (m_ColumnDataRecordTypes[i] != typeof (byte[]))
            {
                throw new ApplicationException(string.Format(c_TypeMismatch, m_ColumnNames[i],
                                                             m_ColumnDataRecordTypes[i].ToString()));
            }

            if (m_ColumnIsLarge[i])
            {
                long dataLength = m_CurrentBuffer.GetBlobLength(colIndex);
                if (buffer != null)
                {
                    // Copies as much as fits. Example: a 100-byte blob, fieldOffset 40, a 50-byte
                    // buffer and bufferoffset 0 give remainingData 60 and remainingBuffer 50, so
                    // 50 bytes are copied and 100 is returned.
                    long remainingData = dataLength - fieldOffset;
                    int remainingBuffer = buffer.Length - bufferoffset;
                    if (remainingData > remainingBuffer)
                    {
                        length = remainingBuffer;
                    }
                    else
                    {
                        length = Convert.ToInt32(remainingData);
                    }

                    Array.Copy(m_CurrentBuffer.GetBlobData(colIndex, Convert.ToInt32(fieldOffset), length), 0,
                               buffer, bufferoffset, length);
                }
                return dataLength;
            }

            if (buffer != null)
            {
                // Non-LOB byte fields are copied from fieldOffset with the caller's length
                // unchanged, and the column's declared maximum length is returned instead of the
                // actual length.
                Array.Copy(m_CurrentBuffer.GetBytes(colIndex), fieldOffset, buffer, Convert.ToInt64(bufferoffset),
                           Convert.ToInt64(length));
            }
            BufferColumn colInfo = m_CurrentBuffer.GetColumnInfo(colIndex);
            return Convert.ToInt64(colInfo.MaxLength);
        }

        public char GetChar(int i)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];

            // Character fields are stored as unsigned 16-bit codes and are mapped through
            // ConvertCodeToChar.
            if (m_ColumnDataRecordTypes[i] == typeof (ushort))
                return ConvertCodeToChar(m_CurrentBuffer.GetUInt16(colIndex));
            else
                return Convert.ToChar(GetConvertedValue(colIndex));
        }

        /// <summary>
        /// Accepts only string fields backed by text or ntext columns and returns the blob's total
        /// length in characters, whether or not a buffer is given.
        /// </summary>
        public long GetChars(int i, long fieldOffset, char[] buffer, int bufferoffset, int length)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];
            BufferColumn bufColInfo = m_CurrentBuffer.GetColumnInfo(colIndex);
            DataType dataType = bufColInfo.DataType;

            if (((m_ColumnDataRecordTypes[i] != typeof(string)) ||
                 ((dataType != DataType.DT_TEXT) && (dataType != DataType.DT_NTEXT))))
            {
                throw new ApplicationException(string.Format(c_TypeMismatch, m_ColumnNames[i],
                                                             m_ColumnDataRecordTypes[i].ToString()));
            }

            long dataLength = m_CurrentBuffer.GetBlobLength(colIndex);
            // Text stores one byte per character and ntext two. Example: a 20-byte ntext blob with
            // fieldOffset 4, an 8-character buffer and bufferoffset 2 gives 10 characters in all
            // and 6 remaining against room for 6, so 6 characters are read from byte 8 for 12
            // bytes, and 10 is returned.
            int numberOfBytes = (DataType.DT_TEXT == dataType) ? 1 : 2;
            if ((buffer != null) && (dataLength > 0))
            {
                long remainingData = (dataLength/Convert.ToInt64(numberOfBytes)) - fieldOffset;
                int remainingBuffer = buffer.Length - bufferoffset;
                if (remainingData > remainingBuffer)
                {
                    length = remainingBuffer;
                }
                else
                {
                    length = Convert.ToInt32(remainingData);
                }

                byte[] blobData = m_CurrentBuffer.GetBlobData(colIndex, Convert.ToInt32(fieldOffset)*numberOfBytes,
                                                              length*numberOfBytes);
                switch (dataType)
                {
                    case DataType.DT_TEXT:
                        Encoding encoder;
                        try
                        {
                            // Single-byte text is decoded with the column's own code page. A code
                            // page the runtime does not support is reported as an
                            // ApplicationException that names the column.
                            encoder = Encoding.GetEncoding(bufColInfo.CodePage);
                        }
                        catch (NotSupportedException)
                        {
                            throw new ApplicationException(
                                string.Format("Could not get code page for column id '{0}' in code page {1}.",
                                              m_ColumnNames[i],
                                              m_CurrentBuffer.GetColumnInfo(colIndex).CodePage));
                        }
                        Array.Copy(encoder.GetChars(blobData), 0, buffer, bufferoffset, length);
                        break;
                    case DataType.DT_NTEXT:
                        // Ntext bytes are decoded as UTF-16 little-endian through
                        // Encoding.Unicode.
                        Array.Copy(Encoding.Unicode.GetChars(blobData), 0, buffer, bufferoffset, length);
                        break;
                }
            }
            return (dataLength/Convert.ToInt64(numberOfBytes));
        }

        public IDataReader GetData(int i)
        {
            // This method is not applicable.
            return null;
        }

        /// <summary>
        /// Reports the managed type's full name as chosen in Initialize, not a database type name.
        /// </summary>
        public string GetDataTypeName(int i)
        {
            IndexCheck(i);
            return m_ColumnDataRecordTypes[i].ToString();
        }

        public DateTime GetDateTime(int i)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];

            if (m_ColumnDataRecordTypes[i] == typeof (DateTime))
                return m_CurrentBuffer.GetDateTime(colIndex);
            else
                return Convert.ToDateTime(GetConvertedValue(colIndex));
        }

        public decimal GetDecimal(int i)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];

            if (m_ColumnDataRecordTypes[i] == typeof (decimal))
                return m_CurrentBuffer.GetDecimal(colIndex);
            else
                return Convert.ToDecimal(GetConvertedValue(colIndex));
        }

        public double GetDouble(int i)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];

            if (m_ColumnDataRecordTypes[i] == typeof (double))
                return m_CurrentBuffer.GetDouble(colIndex);
            else
                return Convert.ToDouble(GetConvertedValue(colIndex));
        }

        public Type GetFieldType(int i)
        {
            IndexCheck(i);
            return m_ColumnDataRecordTypes[i];
        }

        public float GetFloat(int i)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];

            if (m_ColumnDataRecordTypes[i] == typeof(float))
                return m_CurrentBuffer.GetSingle(colIndex);
            else
                return Convert.ToSingle(GetConvertedValue(colIndex));
        }

        /// <summary>
        /// Only Guid-typed fields are accepted. The value is unboxed from the converted buffer
        /// value, so a null value fails the cast.
        /// </summary>
        public Guid GetGuid(int i)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];
            if (m_ColumnDataRecordTypes[i] != typeof (Guid))
            {
                throw new ApplicationException(string.Format(c_TypeMismatch, m_ColumnNames[i],
                                                             m_ColumnDataRecordTypes[i].ToString()));
            }
            return (Guid) GetConvertedValue(colIndex);
        }

        /// <summary>
        /// This function converts an int value to a char value. It is used by the GetChar(Int) method <br/>
        /// because it mirrors the functionality of the converstion functions<br/>
        /// in Microsoft.VisualBasic.Strings.ChrW
        /// </summary>
        /// <remarks>
        /// To emulate Microsoft.VisualBasic.Strings.ChrW, we only need to convert those values outside the <br/>
        /// valid range of .NET character values to their valid equivalent. If the value is within the valid range, <br/>
        /// we can just cast the object to a character.
        /// </remarks>
        /// <param name="CharCode"></param>
        /// <returns></returns>
        public static char ConvertCodeToChar(int CharCode)
        {
            // The accepted range is -32768 to 65535. Masking with 0xFFFF folds negatives onto the
            // upper half of the character range, for example -1 becomes U+FFFF and -32768 becomes
            // U+8000.
            if ((CharCode < -32768) || (CharCode > 65535))
            {
                throw new System.ArgumentException("The character code is outside of the range " + "that can be converted using ChrW.");
            }
            return Convert.ToChar(CharCode & 0xFFFF);
        }

        public short GetInt16(int i)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];

            if (m_ColumnDataRecordTypes[i] == typeof (short))
                return m_CurrentBuffer.GetInt16(colIndex);
            else
                return Convert.ToInt16(GetConvertedValue(colIndex));
        }

        public int GetInt32(int i)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];

            if (m_ColumnDataRecordTypes[i] == typeof (int))
                return m_CurrentBuffer.GetInt32(colIndex);
            else
                return Convert.ToInt32(GetConvertedValue(colIndex));
        }

        public long GetInt64(int i)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];

            if (m_ColumnDataRecordTypes[i] == typeof (long))
                return m_CurrentBuffer.GetInt64(colIndex);
            else
                return Convert.ToInt64(GetConvertedValue(colIndex));
        }

        public string GetName(int i)
        {
            IndexCheck(i);
            return String.Empty;
        }

        public int GetOrdinal(string name)
        {
            // This method is not applicable.
            return 0;
        }

        public DataTable GetSchemaTable()
        {
            // This method is not applicable.
            return null;
        }

        /// <summary>
        /// String fields are read directly from the buffer. Other types are converted from the
        /// boxed value, so a DBNull becomes an empty string.
        /// </summary>
        public string GetString(int i)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];

            if (m_ColumnDataRecordTypes[i] == typeof (string))
                return m_CurrentBuffer.GetString(colIndex);
            else
                return Convert.ToString(GetConvertedValue(colIndex));
        }

        public object GetValue(int i)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];

            // this checks for LOB columns
            return (GetConvertedValue(colIndex));
        }

        /// <summary>
        /// Fills at most as many slots as there are fields. Example: an array of 10 with 6 fields
        /// fills slots 0 to 5 and returns 6. Unlike the single-field getters, no index check is
        /// needed because the count is already clamped.
        /// </summary>
        public int GetValues(object[] values)
        {
            int count = values.Length;
            if (count > m_FieldCount)
                count = m_FieldCount;

            for (int i = 0; i <= count - 1; i++)
            {
                int colIndex = m_ColumnIndexes[i];
                values[i] = GetConvertedValue(colIndex);
            }

            return (count);
        }



        public void Initialize(OracleUpsertDestination dest, string flagColumn,
                                        FormatOptions sys = null, int errorRow = -1)
        {
            // The destination is used through its extended-component interface for the temp table
            // name and the two type-mapping helpers used below.
            IExtendedPipelineComponent ePipe = dest;
            m_errorLineageID = errorRow;
            // A timeout of zero on the destination is replaced by 600000 for the bulk copy, and
            // the batch size is passed through unchanged.
            m_DestAdapter = new OracleBulkCopyWrapper(dest.Connection)
                            {
                                DestinationTableName = ePipe.TempTableName,
                                BulkCopyTimeout = (dest.Timeout == 0) ? 600000 : dest.Timeout,
                                BatchSize = dest.BatchSize
                            };

            IDTSInput100 input = dest.ComponentMetaData.InputCollection[0];
            // Only input columns that carry the custom property named by flagColumn become fields,
            // in collection order. That order is also their position in the column mappings.
            IList<IDTSInputColumn100> cols = GetColumnsWithProperty(input.InputColumnCollection, flagColumn);
            m_FieldCount = cols.Count;
            // Sets the loop's upper bound below. When the flag column is among the fields (or no
            // options are given), offset 1 covers every collected column. When it is missing, the
            // field count grows by one and offset 2 stops the loop one short, leaving the last
            // slot for the flag column. Example: 5 collected columns and no flag column give
            // m_FieldCount 6 with the loop running 0 to 4.
            int offset = 1; // if we don't find it in the collection, it will account for it in the obj
            bool found = false;

            // update and deletes do require this field so if null wiill throw error
            if (sys != null)
            {
                m_System = sys;
                m_FlagColumn = sys.Key;
                foreach (IDTSInputColumn100 c in cols)
                {
                    // This presence test compares names exactly, while the flag index further down
                    // is matched without regard to case.
                    if (c.Name == sys.Key)
                    {
                        found = true;
                    }
                }

                if (!found)
                {
                    m_FieldCount = m_FieldCount + 1;
                    offset = 2; // it will need to account for create the field in the fieldcount;
                }
            }

            m_ColumnIndexes = new int[m_FieldCount];
            m_ColumnDataRecordTypes = new Type[m_FieldCount];
            m_ColumnIsLarge = new bool[m_FieldCount];

            m_ColumnNames = new string[m_FieldCount];
            // Set all the stuff from the METADATA for the buffer
            for (int i = 0; i <= (m_FieldCount - offset); i++)
            {
                IDTSInputColumn100 col = cols[i];

                m_ColumnNames[i] = col.IdentificationString;

                // Set column names correctly in the table
                m_DestAdapter.AddColumnMapping(i, input.ExternalMetadataColumnCollection.GetObjectByID(col.ExternalMetadataColumnID).Name);

                // Set Types
                DataType colDataType = col.DataType;
                bool colIsLarge = false;
                // The helper may change the type to one that fits managed code and reports through
                // colIsLarge whether the column is a LOB. That flag decides the GetBytes path.
                DataType bufferDataType = ePipe.ConvertBufferDataTypeToFitManaged(colDataType, ref colIsLarge);

                // set the type to the data record type
                m_ColumnDataRecordTypes[i] = ePipe.BufferTypeToDataRecordType(bufferDataType);

                //set the column type
                m_ColumnIsLarge[i] = colIsLarge;

                // Without a buffer manager the buffer indexes keep their default of zero and no
                // flag index is recorded, so Read directs every row without flag checks.
                if (dest.BufferManager != null)
                {
                    // Sets the Column Index for looking up values
                    m_ColumnIndexes[i] = dest.BufferManager.FindColumnByLineageID(input.Buffer, col.LineageID);


                    // When a collected column is the flag column, its buffer index is remembered
                    // for the routing in Read.
                    if (string.Compare(m_FlagColumn, col.Name, true, System.Globalization.CultureInfo.CurrentCulture) == 0)
                    {
                        m_FlagColumnID = m_ColumnIndexes[i];
                    }
                }

            }

            // Builds the appended last field for a flag column that lacks the custom property,
            // searching all input columns for it by exact name.
            if (!found && sys != null)
            {
                IDTSInputColumn100 colSys = null;
                foreach (IDTSInputColumn100 ic in input.InputColumnCollection)
                {
                    if (ic.Name == sys.Key)
                    {
                        colSys = ic;
                        break;
                    }
                }

                if (colSys == null)
                {
                    // A flag key that names no input column stops initialization, because the last
                    // slot would otherwise stay empty.
                    throw new Exception("Could not find the flag column in the source columns. Column name is '" + sys.Key + "'");
                }

                m_ColumnNames[(m_FieldCount - 1)] = colSys.IdentificationString;

                // Set column names correctly in the table  // Position is out of metadata object so we have to do this manually
                m_DestAdapter.AddColumnMapping(m_FieldCount - 1, sys.Key);

                DataType flagColumnDataType = colSys.DataType;
                bool flagColumnIsLarge = false;
                DataType flagBufferDataType = ePipe.ConvertBufferDataTypeToFitManaged(flagColumnDataType, ref flagColumnIsLarge);

                // set the type to the data record type
                m_ColumnDataRecordTypes[(m_FieldCount - 1)] = ePipe.BufferTypeToDataRecordType(flagBufferDataType);

                //set the column type
                m_ColumnIsLarge[(m_FieldCount - 1)] = flagColumnIsLarge;
                if (dest.BufferManager != null)
                {
                    // Sets the Column Index for looking up values
                    m_ColumnIndexes[(m_FieldCount - 1)] = dest.BufferManager.FindColumnByLineageID(input.Buffer, colSys.LineageID);

                    // since this value is not in the metadata collection object it will not be reported correctly
                    m_FlagColumnID = m_ColumnIndexes[(m_FieldCount - 1)];
                }
            }
        }

        /// <summary>
        /// Keeps every column whose custom-property lookup succeeds. The lookup throws when the
        /// property is absent, and the empty catch leaves that column out.
        /// </summary>
        private List<IDTSInputColumn100> GetColumnsWithProperty(IDTSInputColumnCollection100 columns, string propertyName)
        {
            var o = new List<IDTSInputColumn100>();            
            foreach (IDTSInputColumn100 col in columns)
            {
                try
                {
                    IDTSCustomProperty100 s = col.CustomPropertyCollection[propertyName];
                    o.Add(col);
                }
                catch
                {
                }
            }

            return o;
        }

        /// <summary>
        /// Checks the buffer's own null flag for the field's column; LOB fields are not treated
        /// differently here.
        /// </summary>
        public bool IsDBNull(int i)
        {
            IndexCheck(i);
            int colIndex = m_ColumnIndexes[i];
            return (m_CurrentBuffer.IsNull(colIndex));
        }

        public bool NextResult()
        {
            return false;
        }

        /// <summary>
        /// Passes in a pipeline buffer from the destination adapter to allow data mass buffer reading.
        /// </summary>
        /// <param name="currentBuffer">Buffer used for reading.</param>
        /// <param name="rowsToProcess">Output the rows are directed to (zero = none).</param>
        public void SetBuffer(PipelineBuffer currentBuffer, int rowsToProcess = 0)
        {
            // Both values must be set before WriteToServer, because the bulk copy calls back into
            // Read and the getters on this buffer. A rowsToProcess of zero turns off row
            // direction.
            m_RowsToProcess = rowsToProcess;
            m_CurrentBuffer = currentBuffer;
            m_DestAdapter.WriteToServer(this);
        }

        /// <summary>
        /// Before this could be called, the Bulk Copy must be set up by:<br/>
        /// Setting destination table<br/>
        /// Adding column mappings - Number of columns in the source buffer must be equal to number rows mapped in destination table<br/>
        /// Calling this methods ensures only buffer specifc stuff is handled and allows unit testing and other processes to handle setup of object externally
        /// </summary>
        public bool Read()
        {
            bool result = false;
            // Advances while the rowset is not finished or the buffer still holds rows; otherwise
            // false is returned without touching the buffer.
            if (!(m_CurrentBuffer.EndOfRowset) || m_CurrentBuffer.RowCount > 0)
            {
                result = m_CurrentBuffer.NextRow();

                // Update, Insert, Delete Row redirection
                if (m_RowsToProcess > 0 & result == true)
                {
                    if (m_FlagColumnID > -1)
                    {
                        // A flag equal to Prefix marks an update. When IsEnabled is false, the row
                        // goes to the error output with code 1000 and the flag column as the error
                        // column, after the message is written if an error column exists.
                        if (Convert.ToString(m_CurrentBuffer[m_FlagColumnID]) == m_System.Prefix)
                        {
                            //This case deals with clear updates.
                            if (m_System.IsEnabled == false)
                            {
                                if (m_errorLineageID > -1)
                                {
                                    m_CurrentBuffer[m_errorLineageID] = "An update was detected and no keys are defined for this update action to occur. You must define keys in the Upsert.";
                                }
                                m_CurrentBuffer.DirectErrorRow(m_RowsToProcess, 1000, m_FlagColumnID);
                            }
                        }

                        // A flag equal to Format marks a delete and follows the same error path
                        // with code 1100.
                        if (Convert.ToString(m_CurrentBuffer[m_FlagColumnID]) == m_System.Format)
                        {
                            //This case deals with clear deletes.
                            if (m_System.IsEnabled == false)
                            {
                                if (m_errorLineageID > -1)
                                {
                                    m_CurrentBuffer[m_errorLineageID] = "A delete was detected and no keys are defined for this delete action to occur. You must define keys in the Upsert.";
                                }
                                m_CurrentBuffer.DirectErrorRow(m_RowsToProcess, 1100, m_FlagColumnID);
                            }
                        }

                        // A flag equal to Suffix is sent to the output. A row whose flag matches
                        // none of the three values is not directed here.
                        if (Convert.ToString(m_CurrentBuffer[m_FlagColumnID]) == m_System.Suffix)
                        {
                            m_CurrentBuffer.DirectRow(m_RowsToProcess);
                        }
                    }
                    else
                    {
                        // With no flag column known, every row read is sent to the output.
                        m_CurrentBuffer.DirectRow(m_RowsToProcess);
                    }
                }
            }

            return (result);
        }

        public int Depth
        {
            get { return 0; }
        }

        /// <summary>
        /// Includes the appended flag column, matching the number of column mappings made in
        /// Initialize.
        /// </summary>
        public int FieldCount
        {
            get { return m_FieldCount; }
        }

        public bool IsClosed
        {
            get { return false; }
        }

        public object this[string name]
        {
            get
            {
                // This method is not applicable.
                return null;
            }
        }

        /// <summary>
        /// Same path as GetValue: the field number is checked, mapped to its buffer column, and the
        /// value is converted with LOB handling.
        /// </summary>
        public object this[int i]
        {
            get
            {
                IndexCheck(i);
                int colIndex = m_ColumnIndexes[i];

                return GetConvertedValue(colIndex);
            }
        }

        public int RecordsAffected
        {
            // Reports the row count of the current buffer, so it needs SetBuffer to have run.
            get { return m_CurrentBuffer.RowCount; }
        }
        public void Close()
        {
            // This method is not applicable.
        }
        /// <summary>
        /// Disposes the bulk-copy wrapper and clears the reference, so a second call does nothing.
        /// The pipeline buffer is not disposed here.
        /// </summary>
        public void Dispose()
        {
            if (m_DestAdapter != null)
            {
                m_DestAdapter.Dispose();
                m_DestAdapter = null;
            }
        }


        #endregion
    }
}
