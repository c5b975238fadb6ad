using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Globalization;
using System.Text;

using Microsoft.SqlServer.Dts.Pipeline;

using DataReader = System.Data.IDataReader;
using DataRecord = System.Data.IDataRecord;

using static GarbeNix.TaskFactory.Components.Delegates;
using GarbeNix.TaskFactory.Components.Destinations.FactTable;

namespace InputCaching
{
  /// <summary>
  /// Class SqlServerPipelineBufferBulkCopyReader
  /// </summary>
  class SqlServerPipelineBufferBulkCopyReader : DataReader
  {

    /// <summary>
    /// Initializes a new instance of the <see cref="SqlServerPipelineBufferBulkCopyReader"/> class.
    /// </summary>
    public SqlServerPipelineBufferBulkCopyReader()
    {

    }

    #region Properties
    #region Component Interface Properties

    /// <summary>
    /// Gets the depth.
    /// </summary>
    /// <value>The depth.</value>
    public int Depth { get { return 0; } }

    /// <summary>
    /// Gets the field count.
    /// </summary>
    /// <value>The field count.</value>
    public int FieldCount { get { return _bufferColumnCount; } }

    /// <summary>
    /// Gets or sets the fire information method.
    /// </summary>
    /// <value>The fire information method.</value>
    public ComponentFireInformation FireInformationMethod { get; set; }

    /// <summary>
    /// Gets a value indicating whether this instance is closed.
    /// </summary>
    /// <value><c>true</c> if this instance is closed; otherwise, <c>false</c>.</value>
    public bool IsClosed { get { return false; } }

    /// <summary>
    /// Gets the records affected.
    /// </summary>
    /// <value>The records affected.</value>
    public int RecordsAffected { get { return _buffer.RowCount; } }
    #endregion

    #region Record Interface Properties
    /// <summary>
    /// Indexer property for the DataReader object; lookup by name is not supported.
    /// </summary>
    /// <returns>Always null.</returns>
    public object this[string name] { get { return null; } }

    /// <summary>
    ///  Indexer property for the DataReader object. 
    /// </summary>
    public object this[int i]
    {
      get
      {
        // The ordinal is checked against the mapping count before the lookup, so an out-of-range
        // index raises ApplicationException rather than IndexOutOfRangeException.
        ValidateOrdinal(i);
        // Reader ordinals follow the mapping order, while the buffer is addressed by each
        // mapping's BufferIndex, so the two numberings can differ.
        int bufferIndex = _bufferIndexes[i];
        return GetColumnValue(bufferIndex);
      }
    }
    #endregion
    #endregion


    #region Component Interface Members

    /// <summary>
    /// Closes this instance.
    /// </summary>
    public void Close()
    {

    }

    /// <summary>
    /// Begins the batch.
    /// </summary>
    /// <param name="buffer">The buffer.</param>
    /// <param name="rowDirectionSkip">The row direction skip.</param>
    public void WriteBuffer(PipelineBuffer buffer, int rowDirectionSkip = 0)
    {
      // Both fields must be set before WriteToServer, because SqlBulkCopy calls back into Read and
      // GetValue on this same instance during the call.
      _rowDirectionSkip = rowDirectionSkip;
      _buffer = buffer;
      // PrepareBulkCopy must have run first; otherwise _sqlBulkCopy is null and this throws
      // NullReferenceException.
      _sqlBulkCopy.WriteToServer(this);
    }

    /// <summary>
    /// Adds the mappings.
    /// </summary>
    /// <param name="connection">The connection.</param>
    /// <param name="transaction">The transaction.</param>
    /// <param name="tableName">Name of the table.</param>
    /// <param name="mappings">The mappings.</param>
    /// <param name="bulkCopyTimeout">The bulk copy timeout.</param>
    /// <param name="outputTable">The output table.</param>
    public void PrepareBulkCopy(SqlConnection connection, SqlTransaction transaction, string tableName, List<SqlServerPipelineBulkCopyMapping> mappings, int bulkCopyTimeout = 600, int outputTable = -1)
    {
      // Passing the caller's transaction makes the bulk load commit or roll back with it; the
      // default timeout of 600 is in seconds.
      _sqlBulkCopy = new SqlBulkCopy(connection, SqlBulkCopyOptions.Default, transaction)
      {
        DestinationTableName = tableName,
        BulkCopyTimeout = bulkCopyTimeout
      };

      // All per-column arrays share this length, so index i in each of them describes the same
      // mapping.
      _bufferColumnCount = mappings.Count;
      _bufferIndexes = new int[_bufferColumnCount];
      _columnTypes = new Type[_bufferColumnCount];
      _isType64Bits = new bool[_bufferColumnCount];
      _columnNames = new string[_bufferColumnCount];
      _identifierString = new string[_bufferColumnCount];

      for (int i = 0; i < _bufferColumnCount; i++)
      {
        SqlServerPipelineBulkCopyMapping mapping = mappings[i];
        _columnNames[i] = mapping.Name;
        _identifierString[i] = mapping.IdentificationString;
        FireInformationMethod?.Invoke(0, "SqlServerPipelineBufferBulkCopyReader",
          string.Format(CultureInfo.InvariantCulture, "Mapping {0} to {1}", mapping.Name, mapping.MappedTo));
        // SourceOrdinal is set to the loop index so SqlBulkCopy reads column i from this reader,
        // which matches the ordinals resolved through _bufferIndexes.
        SqlBulkCopyColumnMapping bulkCopyMapping = new SqlBulkCopyColumnMapping(mapping.Name, mapping.MappedTo)
        {
          SourceOrdinal = i
        };

        _sqlBulkCopy.ColumnMappings.Add(bulkCopyMapping);
        _columnTypes[i] = mapping.DataRecordType;
        _isType64Bits[i] = mapping.IsType64Bit;
        _bufferIndexes[i] = mapping.BufferIndex;
      }
    }
    #endregion

    #region Record Interface Members

    /// <summary>
    /// Determines whether the specified value is DB null.
    /// </summary>
    /// <param name="i">The i.</param>
    /// <returns><c>true</c> if the specified value is DB null; otherwise, <c>false</c>.</returns>
    /// <exception cref="System.ApplicationException"></exception>
    public bool IsDBNull(int i)
    {
      ValidateOrdinal(i);
      int bufferIndex = _bufferIndexes[i];
      return _buffer.IsNull(bufferIndex);
    }

    /// <summary>
    /// Nexts the result.
    /// </summary>
    /// <returns><c>true</c> if the reader advanced to the next result set; otherwise, <c>false</c>.</returns>
    public bool NextResult()
    {
      return false;
    }

    /// <summary>
    /// Reads this instance.
    /// </summary>
    /// <returns><c>true</c> if the record advanced to the next instance; otherwise, <c>false</c>.</returns>
    public bool Read()
    {
      bool returnValue = false;

      // Once the buffer reports end of rowset and holds no rows, there is nothing left, so the bulk
      // copy is told the data is finished.
      if (_buffer.EndOfRowset == true && _buffer.RowCount == 0) return returnValue;

      // NextRow moves the buffer to the next row and returns false once the rows in this buffer
      // are used up.
      returnValue = _buffer.NextRow();

      // When a positive output id is given, each row that was read is also sent to that output;
      // zero or less leaves row direction unchanged.
      if (_rowDirectionSkip > 0 && returnValue)
      {
        _buffer.DirectRow(_rowDirectionSkip);
      }

      return returnValue;
    }

    #endregion

    #region DataRecord Methods

    /// <summary>
    /// Releases the bulk copy.
    /// </summary>
    public void Dispose()
    {
      _sqlBulkCopy = null;
    }

    /// <summary>
    /// Gets the boolean.
    /// </summary> 
    /// <returns>The value of the column as a Boolean.</returns>
    public bool GetBoolean(int i)
    {
      return false;
    }

    /// <summary>
    /// Gets the byte.
    /// </summary>
    /// <returns>The value of the column as an 8-bit unsigned integer.</returns>
    public byte GetByte(int i)
    {
      return 0;
    }

    /// <summary>
    /// Gets the bytes.
    /// </summary>
    /// <returns>The actual number of bytes read.</returns>
    public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
    {
      return 0;
    }

    /// <summary>
    /// Gets the char.
    /// </summary>
    /// <returns>The value of the column as a single character.</returns>
    public char GetChar(int i)
    {
      return '\x0000';
    }

    /// <summary>
    /// Gets the chars.
    /// </summary>
    /// <returns>The actual number of characters read.</returns>
    public long GetChars(int i, long fieldOffset, char[] buffer, int bufferoffset, int length)
    {
      return 0;
    }

    /// <summary>
    /// Gets a nested data reader for the requested column ordinal; not supported.
    /// </summary>
    /// <returns>Always null.</returns>
    public System.Data.IDataReader GetData(int i)
    {
      return null;
    }

    /// <summary>
    /// Gets the name of the data type.
    /// </summary>
    /// <returns>The name of the data type.</returns>
    /// <exception cref="System.ApplicationException"></exception>
    public string GetDataTypeName(int i)
    {
      ValidateOrdinal(i);
      return (_columnTypes[i]).ToString();
    }

    /// <summary>
    /// Gets the date time.
    /// </summary>
    /// <returns>Value of the requested column as a <see cref="T:System.DateTime" /> object. </returns> 
    public DateTime GetDateTime(int i)
    {
      return new DateTime();
    }

    /// <summary>
    /// Gets the decimal.
    /// </summary>
    /// <returns>The value of the specified column.</returns> 
    public decimal GetDecimal(int i)
    {
      return 0m;
    }

    /// <summary>
    /// Gets the double.
    /// </summary>
    /// <returns>The value of the specified column.</returns>
    public double GetDouble(int i)
    {
      return 0d;
    }

    /// <summary>
    /// Gets the type of the field.
    /// </summary>
    /// <returns>The type representing the column value.</returns>
    /// <exception cref="System.ApplicationException"></exception>
    public Type GetFieldType(int i)
    {
      ValidateOrdinal(i);
      return _columnTypes[i];
    }

    /// <summary>
    /// Gets the float.
    /// </summary>  
    /// <returns>The value that was read from the specified column as a <see cref="T:System.Single" />.</returns>
    public float GetFloat(int i)
    {
      return (float)0f;
    }

    /// <summary>
    /// Gets the unique identifier.
    /// </summary>
    /// <returns>The value of the specified column.</returns> 
    public Guid GetGuid(int i)
    {
      return new Guid();
    }

    /// <summary>
    /// Gets the int16.
    /// </summary>
    /// <returns>The value of the specified column.</returns>  
    public Int16 GetInt16(int i)
    {
      return 0;
    }

    /// <summary>
    /// Gets the int32.
    /// </summary>
    /// <returns>The value of the specified column.</returns>  
    public Int32 GetInt32(int i)
    {
      return 0;
    }

    /// <summary>
    /// Gets the int64.
    /// </summary>
    /// <returns>The value of the specified column.</returns>  
    public Int64 GetInt64(int i)
    {
      return 0;
    }

    /// <summary>
    /// Returns the name of the specified column ordinal.
    /// </summary>    
    /// <returns>The name of the specified column.</returns>
    /// <exception cref="System.ApplicationException"></exception>
    public string GetName(int i)
    {
      ValidateOrdinal(i);
      return _columnNames[i];
    }

    /// <summary>
    /// Gets the ordinal.
    /// </summary>
    /// <returns>The zero-based column ordinal.</returns>
    public int GetOrdinal(string name)
    {
      return default(int);
    }

    /// <summary>
    /// Gets the schema table.
    /// </summary>
    /// <returns>Always null.</returns>
    public System.Data.DataTable GetSchemaTable()
    {
      return null;
    }

    /// <summary>
    /// Gets the string.
    /// </summary>  
    /// <returns>Value of the requested column as a <see cref="System.String" /> object. </returns>
    /// <exception cref="System.ApplicationException"></exception>
    public string GetString(int i)
    {
      ValidateOrdinal(i);
      int bufferIndex = _bufferIndexes[i];
      // String columns are read straight from the buffer; any other type is boxed and converted,
      // and DBNull converts to an empty string.
      if (_columnTypes[i] == typeof(string))
      {
        return _buffer.GetString(bufferIndex);
      }
      return Convert.ToString(GetColumnValue(bufferIndex));
    }

    /// <summary>
    /// Gets the value.
    /// </summary>
    /// <returns>A System.Object instance.</returns>
    /// <exception cref="System.ApplicationException"></exception>
    public object GetValue(int i)
    {
      ValidateOrdinal(i);
      int bufferIndex = _bufferIndexes[i];
      return GetColumnValue(bufferIndex);
    }

    /// <summary>
    /// Gets the values.
    /// </summary>
    /// <returns>The number of instances of System.Object in the array.</returns>
    /// <exception cref="System.ArgumentNullException"></exception>
    public int GetValues(object[] values)
    {
      if (values == null) throw new ArgumentNullException("values");

      // Copies at most as many values as both the array and the mapping can hold, so a short array
      // gets a partial row and a long one keeps its extra slots unchanged.
      int columnsLeftToCopy = values.Length;
      if (columnsLeftToCopy > _bufferColumnCount)
      {
        columnsLeftToCopy = _bufferColumnCount;
      }

      for (int i = 0; i < columnsLeftToCopy; i++)
      {
        int bufferIndex = _bufferIndexes[i];
        values[i] = GetColumnValue(bufferIndex);
      }

      return columnsLeftToCopy;
    }

    #endregion

    #region Private data members

    /// <summary>
    /// The _buffer
    /// </summary>
    private PipelineBuffer _buffer;

    /// <summary>
    /// The _row direction skip
    /// </summary>
    private int _rowDirectionSkip;

    /// <summary>
    /// The _SQL bulk copy
    /// </summary>
    private SqlBulkCopy _sqlBulkCopy;

    /// <summary>
    /// The _buffer column count
    /// </summary>
    private int _bufferColumnCount;

    /// <summary>
    /// The _column names
    /// </summary>
    private string[] _columnNames;

    /// <summary>
    /// The _buffer indexes
    /// </summary>
    private int[] _bufferIndexes;

    /// <summary>
    /// The _column types
    /// </summary>
    private Type[] _columnTypes;

    /// <summary>
    /// The _identifier strings
    /// </summary>
    private string[] _identifierString;

    private bool[] _isType64Bits;
    #endregion

    #region Private methods
    /// <summary>
    /// Validates the ordinal.
    /// </summary>
    /// <param name="ordinal">The ordinal.</param>
    /// <exception cref="System.ApplicationException">Column does not exist for index</exception>
    private void ValidateOrdinal(int ordinal)
    {
      if (ordinal < 0 || ordinal >= _bufferColumnCount)
      {
        throw new ApplicationException(string.Format(CultureInfo.InvariantCulture, "Column does not exist for index ({0})", ordinal));
      }
    }

    /// <summary>
    /// Gets the column value.
    /// </summary>
    /// <param name="bufferIndex">Index of the buffer.</param>
    /// <returns>System.Object.</returns>
    /// <exception cref="System.Exception">GetBlobLength out of range, Min &amp; Max Int32.</exception>
    private object GetColumnValue(int bufferIndex)
    {
      // Long-data columns come back as BlobColumn objects, and these must be read as bytes to get
      // their values.
      object value = _buffer[bufferIndex];

      if (value == null)
      {
        value = DBNull.Value;
      }
      else if (value is BlobColumn)
      {
        if (((BlobColumn)value).IsNull)
        {
          value = DBNull.Value;
        }
        else
        {
          var bufferColumn = _buffer.GetColumnInfo(bufferIndex);
          int codepage = bufferColumn.CodePage;
          uint blobLength = _buffer.GetBlobLength(bufferIndex);


          // A uint can never be below zero, so only the upper limit can be hit. That check lets
          // Convert.ToInt32 below run without overflow.
          if (blobLength < 0 || blobLength > Int32.MaxValue)
          {
            throw new Exception("GetBlobLength out of range, Min & Max Int32.");
          }

          var y = Convert.ToInt32(blobLength);

          // The whole blob is read in one call from offset zero, so its full length is held in
          // memory at once.
          byte[] bytes = _buffer.GetBlobData(bufferIndex, 0, y);

          var inferredTypes = _buffer.GetColumnInfo(bufferIndex);

          // Text blobs are decoded into strings and image blobs are passed on as raw bytes. Any
          // other blob type leaves value as the BlobColumn object itself.
          switch (inferredTypes.DataType)
          {
            case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT:
              // DT_NTEXT holds UTF-16 little-endian data, so it is decoded with Encoding.Unicode
              // and no code page is needed.
              value = Encoding.Unicode.GetString(bytes, 0, y);
              break;

            case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT:
              // DT_TEXT is single-byte or multi-byte text, so it is decoded with the column's own
              // code page.
              value = Encoding.GetEncoding(codepage).GetString(bytes, 0, y);
              break;

            case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE:
              value = bytes;
              break;

          }

        }
      }
      return value;
    }

    #endregion
  }
}
