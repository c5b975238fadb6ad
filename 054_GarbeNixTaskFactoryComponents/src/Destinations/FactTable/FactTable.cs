/*
 * Streams rows from an SSIS pipeline buffer into SQL Server through SqlBulkCopy by presenting the
 * buffer as an IDataReader. Initialize must run first: it takes a list of
 * SqlServerPipelineBulkCopyMapping entries, creates the SqlBulkCopy and adds one column mapping
 * per entry. It also records, for each reader ordinal, the buffer column index and the declared
 * .NET type. Run then attaches a buffer and hands the reader itself to WriteToServer. The value
 * members turn an ordinal into a buffer index and convert nulls and blob columns on the way.
 * FactTableMapping and SourceColumn only hold column names and flags.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Odbc;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Text;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.TempTableStatementBuilders;
using GarbeNix.TaskFactory.ConnectionManagers120;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.Common;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.UserInterface;
using GarbeNix.TaskFactory.Components.ThreadHelper;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable
{
    public class FactTableMapping
    {
        public string DestinationColumn { get; set; }

        public string SourceColumnName { get; set; }

        public string AliasedSourceName { get; set; }

        public bool IsKey { get; set; }

        public bool IsIdentity { get; set; }
    }

    public class SourceColumn
    {
        public SourceColumn()
        {
            
        }

        /// <summary>
        /// Rejects a null or empty column name with ArgumentNullException, so an instance built
        /// this way always has a name; the parameterless constructor leaves ColumnName null and
        /// LineageId zero.
        /// </summary>
        public SourceColumn(int lineageId, string columnName)
        {
            if (string.IsNullOrEmpty(columnName))
            {
                throw new ArgumentNullException("columnName");
            }
            LineageId = lineageId;
            ColumnName = columnName;
        }
        public int LineageId { get; set; }

        public string ColumnName { get; set; }
    }

    /// <summary>
    /// Adapts one PipelineBuffer at a time to IDataReader. Only the members that report columns,
    /// advance rows or return values as objects read the buffer. The typed getters return default
    /// values without touching it.
    /// </summary>
    internal class SqlServerPipelineBufferBulkCopyReader : IDataReader
    {
        private PipelineBuffer _buffer;

        private SqlBulkCopy _bulkCopy;

        private int _columnCount;

        /// <summary>
        /// Holds each mapping's IdentificationString, filled by Initialize in ordinal order.
        /// </summary>
        private string[] _columnIDs;

        /// <summary>
        /// Translates a reader ordinal to a buffer column index; for example, if the second mapping
        /// has BufferIndex 7, ordinal 1 reads buffer column 7.
        /// </summary>
        private int[] _columnIndexes;

        private string[] _indexNames;

        private bool[] _isValueInt64;
        /// <summary>
        /// Declared .NET type per ordinal, taken from DataRecordType and reported by GetFieldType
        /// and GetDataTypeName; GetString also uses it to choose between a direct string read and a
        /// conversion.
        /// </summary>
        private Type[] _columnTypes;

        /// <summary>
        /// Output that each row read is redirected to; zero, the default in Run, leaves rows where
        /// they are.
        /// </summary>
        private int _bufferOutputID;

        private int _errorDescriptionIndex = -1;
        /// <summary>
        /// Optional callback; when it is set before Initialize, it receives one information message
        /// per column mapping.
        /// </summary>
        public Delegates.ComponentFireInformation FireInformationMethod { get; set; }

        private const string CannotConvertColumnErrorMessage = "Cannot convert {0} to data type {1}";

        /// <summary>
        /// Guards the ordinal-based members: a negative index, or one greater than FieldCount,
        /// throws ApplicationException naming the index.
        /// </summary>
        private void DoesColumnExist(int columnIndex)
        {
            if ((columnIndex < 0 || columnIndex > _columnCount))
            {
                throw new ApplicationException(string.Format("Column does not exist for index ({0})", columnIndex));
            }
        }

        /// <summary>
        /// Takes a buffer column index, not a reader ordinal. Returns DBNull.Value for a null value
        /// or a null blob. A non-null blob is decoded in one read: DT_NTEXT as UTF-16, DT_TEXT with
        /// the column's code page, DT_IMAGE as the raw byte array. Any other value, including a
        /// blob of another type, is returned as the buffer gave it.
        /// </summary>
        private object GetColumnValue(int columnIndex)
        {
            var columnValue = _buffer[columnIndex];

            // When we encoutner a null value 
            if (columnValue == null)
            {
                columnValue = DBNull.Value;
            }
            else if (columnValue is BlobColumn)
            {
                if (((BlobColumn)columnValue).IsNull)
                {
                    columnValue = DBNull.Value;
                }
                else
                {
                    var ssisCodePage = _buffer.GetColumnInfo(columnIndex).CodePage;
                    // We can't use the GetStream based methods because our
                    // destination can't accept input type DT_NTEXT for the Source Property
                    // or for the Parameter Value
                    // have to instead process in single buffer N_MAX so we cannot lazy load ntext/text/blob
                     var blobLength = _buffer.GetBlobLength(columnIndex);
             
                    // The whole blob is read at once, and GetBlobData takes an int count, so a
                    // length outside 0 to Int32.MaxValue throws before any data is read.
                    if (blobLength < 0 || blobLength > Int32.MaxValue)
                    {
                        throw new Exception("GetBlobLength out of range, Min & Max Int32.");
                    }

                    var bufferLength = Convert.ToInt32(blobLength);

                    var bytes = _buffer.GetBlobData(columnIndex, 0, bufferLength);

                    var columnDatatype = _buffer.GetColumnInfo(columnIndex).DataType;

                    // Many datatype conversions are failing when we come off of a blob column buffer.  
                    // Direct conversion to a string with a GetString(encode) and with
                    // a GetEncoding(codepage)() seems to be reasonably successful.  
                    if (columnDatatype == DataType.DT_NTEXT)
                    {

                        // Encoding.Unicode is UTF-16 little-endian with two bytes per character
                        // here, so a 10-byte blob decodes to a 5-character string.
                        columnValue = Encoding.Unicode.GetString(bytes, 0, bufferLength);

                    }
                    else if (columnDatatype == DataType.DT_TEXT)
                    {
                        // DT_TEXT bytes are in the column's own code page, so they are decoded
                        // with the encoding for that code page rather than a fixed one.
                        columnValue = Encoding.GetEncoding(ssisCodePage).GetString(bytes, 0, bufferLength);
                    }
                    else if (columnDatatype == DataType.DT_IMAGE)
                    {
                        columnValue = bytes;
                    }
                }
            }
            return columnValue;
        }

        public void Close()
        {
        }

        /// <summary>
        /// Only drops the reference to the SqlBulkCopy; Initialize has to run again before the next
        /// Run.
        /// </summary>
        public void Dispose()
        {
            // Dispose is no use
            _bulkCopy = null;
        }

        public bool GetBoolean(int i)
        {
            return false;
        }

        public byte GetByte(int i)
        {
            return 0;
        }

        public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
        {
            return 0;
        }

        public char GetChar(int i)
        {
            return default(char);
        }

        public long GetChars(int i, long fieldOffset, char[] buffer, int bufferoffset, int length)
        {
            return 0;
        }

        public IDataReader GetData(int i)
        {
            return null;
        }

        /// <summary>
        /// Reports the .NET type name recorded for the ordinal in Initialize.
        /// </summary>
        public string GetDataTypeName(int i)
        {
            DoesColumnExist(i);
            return _columnTypes[i].ToString();
        }

        public DateTime GetDateTime(int i)
        {
            return default(DateTime);
        }

        public decimal GetDecimal(int i)
        {
            return 0;
        }

        public double GetDouble(int i)
        {
            return 0;
        }

        public Type GetFieldType(int i)
        {
            DoesColumnExist(i);
            return _columnTypes[i];
           
        }

        public float GetFloat(int i)
        {
            return 0;
        }

        public Guid GetGuid(int i)
        {
            return default(Guid);
        }

        public short GetInt16(int i)
        {
            return 0;
        }

        public int GetInt32(int i)
        {
            return 0;
        }

        public long GetInt64(int i)
        {
            return 0;
        }

        /// <summary>
        /// Returns the source-side mapping name stored for that ordinal.
        /// </summary>
        public string GetName(int i)
        {
            DoesColumnExist(i);
            return _indexNames[i];
        }

        public int GetOrdinal(string name)
        {
            return 0;
        }

        public DataTable GetSchemaTable()
        {
            // No schema table is given
            return null;
        }

        /// <summary>
        /// When the ordinal is declared as string, the buffer's own string read is used. Otherwise
        /// the value goes through GetColumnValue and Convert.ToString, so a null value there
        /// becomes an empty string.
        /// </summary>
        public string GetString(int i)
        {
            DoesColumnExist(i);
            var columnIndex = _columnIndexes[i];
            // In According to SSIS DataType
             if (_columnTypes[i] == typeof(string))
             {
                 return _buffer.GetString(columnIndex);
             }
            return Convert.ToString(GetColumnValue(columnIndex));
        }

        public object GetValue(int i)
        {
            DoesColumnExist(i);
            var columnIndex = _columnIndexes[i];
            return GetColumnValue(columnIndex);
        }

        /// <summary>
        /// Fills values.Length or FieldCount entries, whichever is smaller, and returns that count;
        /// an array of 10 with 4 mapped columns gets 4 values and the other 6 slots stay untouched.
        /// </summary>
        public int GetValues(object[] values)
        {
            var count = values.Length;
            if (count > _columnCount)
            {
                count = _columnCount;
            }

            for (int Index = 0; Index <= (count - 1); Index++)
            {
                var columnIndex = _columnIndexes[Index];
                values[Index] = GetColumnValue(columnIndex);
            }

            return count;
        }

        /// <summary>
        /// Run BulkCopy Step
        /// </summary>
        /// <param name="connection">The connection to copy into.</param><param name="transaction">Optional.  The transaction to enlist in.</param><param name="tempTableName">Destination Table</param>
        /// <param name="mappedColumns">Column Mappings</param><param name="bulkCopyTimeout">Default 600.</param>
        /// <param name="errorRowDescriptionIndex">Default -1</param>
        public void Initialize(SqlConnection connection, SqlTransaction transaction, string tempTableName,
            List<SqlServerPipelineBulkCopyMapping> mappedColumns, int bulkCopyTimeout = 600, int errorRowDescriptionIndex = -1)
        {
            // The SqlBulkCopy uses default options, the given destination table and timeout, and
            // enlists in the transaction passed in.
            _errorDescriptionIndex = errorRowDescriptionIndex;
            _bulkCopy = new SqlBulkCopy(connection, SqlBulkCopyOptions.Default, transaction)
            {
                DestinationTableName = tempTableName,
                BulkCopyTimeout = bulkCopyTimeout
            };

            // Every per-column array is sized by the mapping count, so index i in each of them
            // describes mappedColumns[i].
            _columnCount = mappedColumns.Count;
            _columnIndexes = new int[_columnCount];
            _columnTypes = new Type[_columnCount];
            _isValueInt64 = new bool[_columnCount];
            _indexNames = new string[_columnCount];
            _columnIDs = new string[_columnCount];

            for (var Index = 0; Index < _columnCount; Index++)
            {
                var mappedColumn = mappedColumns[Index];
                _indexNames[Index] = mappedColumn.Name;
                _columnIDs[Index] = mappedColumn.IdentificationString;
                if (FireInformationMethod != null)
                {
                    FireInformationMethod(0, "SqlServerPipelineBufferBulkCopyReader", string.Format("Mapping {0} to {1}", mappedColumn.Name, mappedColumn.MappedTo));
                }
                // Pairs the source name with the destination column MappedTo, and binds the source
                // side to the list position Index, matching the ordinals this reader exposes.
                SqlBulkCopyColumnMapping columnMapping = new SqlBulkCopyColumnMapping(mappedColumn.Name, mappedColumn.MappedTo)
                {
                    SourceOrdinal = Index
                };
                _bulkCopy.ColumnMappings.Add(columnMapping);

                // Code to map the datatypes
                _columnTypes[Index] = mappedColumn.DataRecordType;


                _isValueInt64[Index] = mappedColumn.IsType64Bit;
                _columnIndexes[Index] = mappedColumn.BufferIndex;
            }
        }

        /// <summary>
        /// Checks the buffer column behind the ordinal directly, without the blob handling that
        /// GetColumnValue applies.
        /// </summary>
        public bool IsDBNull(int i)
        {
            DoesColumnExist(i);
            var columnIndex = _columnIndexes[i];
            return _buffer.IsNull(columnIndex);
        }

        public bool NextResult()
        {
            return false;
        }

        /// <summary>
        /// Needs the SqlBulkCopy created by Initialize. Attaches the buffer and blocks in
        /// WriteToServer until Read reports no more rows; an output ID above zero sends each row
        /// read to that output.
        /// </summary>
        public void Run(PipelineBuffer buffer, int bufferOutputID = 0)
        {
            _bufferOutputID = bufferOutputID;
            _buffer = buffer;
            _bulkCopy.WriteToServer(this);
        }

        /// <summary>
        /// Advances while the buffer is not at end of rowset or still holds rows; NextRow returns
        /// false after the last row, which ends the copy.
        /// </summary>
        public bool Read()
        {
            bool foundRow = false;
            if (!_buffer.EndOfRowset || _buffer.RowCount > 0)
            {
                foundRow = _buffer.NextRow();

                // Only a row that was actually found is redirected, so the final call that finds
                // no row sends nothing.
                if ((_bufferOutputID > 0) & foundRow)
                {
                    _buffer.DirectRow(_bufferOutputID);
                }
            }
            return foundRow;
        }

        public int Depth
        {
            get { return 0; }
        }

        public int FieldCount
        {
            get { return _columnCount; }
        }

        public bool IsClosed
        {
            get { return false; }
        }

        public object this[string name]
        {
            get { return null; }
        }

        /// <summary>
        /// Follows the same path as GetValue: the ordinal becomes a buffer index, then
        /// GetColumnValue converts the value.
        /// </summary>
        public object this[int i]
        {
            get
            {
                DoesColumnExist(i);
                var columnIndex = _columnIndexes[i];
                return GetColumnValue(columnIndex);
            }
        }

        public int RecordsAffected
        {
            get
            {
                // Reports the buffer's row count, not the number of rows the server wrote.
                return _buffer.RowCount;
            }
        }
    }

    /// <summary>
    /// Describes one copied column and is immutable after construction. Name is the source-side
    /// name and MappedTo the destination column. BufferIndex is the buffer position read for it,
    /// and DataRecordType is the type reported to the bulk copy.
    /// </summary>
    public class SqlServerPipelineBulkCopyMapping
    {
        public SqlServerPipelineBulkCopyMapping(int id, string name, string mappedTo, int bufferIndex, DataType dataType, Type dataRecordType, bool isType64Bit, int lineageId, string identificationString)
        {
            Id = id;
            Name = name;
            MappedTo = mappedTo;
            BufferIndex = bufferIndex;
            DataType = dataType;
            IsType64Bit = isType64Bit;
            DataRecordType = dataRecordType;
            LineageId = lineageId;
            IdentificationString = identificationString;
        }
        public int Id { get; private set; }
        public string Name { get; private set; }
        public int BufferIndex { get; private set; }
        public DataType DataType { get; private set; }
        public Type DataRecordType { get; private set; }
        public bool IsType64Bit { get; private set; }
        public int LineageId { get; private set; }
        public string IdentificationString { get; private set; }
        public string MappedTo { get; private set; }
    }
}
