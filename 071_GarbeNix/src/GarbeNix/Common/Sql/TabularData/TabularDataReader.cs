namespace GarbeNix.Common.Sql.TabularData
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Text;
    using LumenWorks.Framework.IO.Csv;

    /// <summary>
    /// Adaptor class for reading tabular data from a CsvReader.
    /// </summary>
    public sealed class TabularDataReader : IDataReader
    {
        #region Fields

        private readonly CultureInfo cultureInfo;
        private readonly Encoding encoding;
        private CsvReader csvReader;
        private bool _disposed;
        private CsvReader.RecordEnumerator _enumerator;
        private IList<TabularDataField> fieldList;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="TabularDataReader" /> class.
        /// </summary>
        /// <param name="csvReader">The CSV reader.</param>
        /// <param name="fieldList">The field list.</param>
        public TabularDataReader(CsvReader csvReader, IEnumerable<TabularDataField> fieldList)
            : this(csvReader, fieldList, CultureInfo.InvariantCulture, Encoding.UTF8)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TabularDataReader" /> class.
        /// </summary>
        /// <param name="csvReader">The CSV reader.</param>
        /// <param name="fieldList">The field list.</param>
        /// <param name="cultureInfo">The culture info.</param>
        /// <param name="encoding">The encoding.</param>
        /// <exception cref="System.ArgumentNullException">
        /// csvReader
        /// or
        /// fieldList
        /// or
        /// cultureInfo
        /// or
        /// encoding
        /// </exception>
        public TabularDataReader(CsvReader csvReader, IEnumerable<TabularDataField> fieldList, CultureInfo cultureInfo, Encoding encoding)
        {
            if (csvReader == null)
            {
                throw new ArgumentNullException("csvReader");
            }
            if (fieldList == null)
            {
                throw new ArgumentNullException("fieldList");
            }
            if (cultureInfo == null)
            {
                throw new ArgumentNullException("cultureInfo");
            }
            if (encoding == null)
            {
                throw new ArgumentNullException("encoding");
            }

            // The field list is copied, so later changes to the caller's sequence do not alter the
            // names or types reported here. Dispose clears only this copy.
            this.fieldList = new List<TabularDataField>(fieldList);
            this.csvReader = csvReader;
            // The enumerator is taken once, here. The validation helpers treat a null Current as
            // "no row read yet".
            this._enumerator = this.csvReader.GetEnumerator();
            this.cultureInfo = cultureInfo;
            this.encoding = encoding;
        }
        #endregion Constructors

        #region Destructors

        /// <summary>
        /// Finalizes an instance of the <see cref="TabularDataReader"/> class.
        /// </summary>
        ~TabularDataReader()
        {
            // Passes false so that only the field list is released during finalization.
            this.Dispose(false);
        }

        #endregion Destructors

        #region Properties

        /// <summary>
        /// Gets the depth.
        /// </summary>
        /// <value>
        /// The depth.
        /// </value>
        public int Depth
        {
            // Rows are flat, so nesting depth is always 0.
            get { return 0; }
        }

        /// <summary>
        /// Gets the encoding.
        /// </summary>
        /// <value>
        /// The encoding.
        /// </value>
        public Encoding Encoding
        {
            get { return this.encoding; }
        }

        /// <summary>
        /// Gets the field count.
        /// </summary>
        /// <value>
        /// The field count.
        /// </value>
        public int FieldCount
        {
            get
            {
                // Index 0 only checks that the reader is still open; a closed reader throws
                // InvalidOperationException.
                this.ValidateIndex(0);
                // Before the first Read the count comes from the schema. After that it comes from
                // the width of the current record, so a row can report a different count than the
                // schema: with 3 schema fields and a 4-cell row, the count is 4.
                return this._enumerator.Current == null ? this.fieldList.Count : this._enumerator.Current.Length;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is closed.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is closed; otherwise, <c>false</c>.
        /// </value>
        public bool IsClosed
        {
            // Closed exactly when Close or Dispose has cleared the CSV reader.
            get { return this.csvReader == null; }
        }

        /// <summary>
        /// Gets the number of rows changed, inserted, or deleted by execution of the Transact-SQL statement.
        /// </summary>
        /// <value>
        /// The records affected.
        /// </value>
        public int RecordsAffected
        {
            // Reading changes no rows.
            get { return 0; }
        }

        /// <summary>
        /// Gets the Data Record's <see cref="System.Object" /> at the specified index.
        /// </summary>
        /// <value>
        /// The <see cref="System.Object" />.
        /// </value>
        /// <param name="i">The field index.</param>
        /// <returns> The value at index <paramref name="i" />.</returns>
        object IDataRecord.this[int i]
        {
            get
            {
                this.ValidateCurrentRowIndex(i);
                return this._enumerator.Current[i];
            }
        }

        /// <summary>
        /// Gets the Data Record's <see cref="System.Object" /> at the specified index.
        /// </summary>
        /// <value>
        /// The <see cref="System.Object" />.
        /// </value>
        /// <param name="name">The name.</param>
        /// <returns> The value associated with the <paramref name="name" />.</returns>
        object IDataRecord.this[string name]
        {
            get
            {
                // The ordinal is resolved by the CSV reader's header lookup, not by the schema
                // field list, so the name must match a column header in the file.
                int i = this.GetOrdinal(name);
                this.ValidateCurrentRowIndex(i);
                return this._enumerator.Current[i];
            }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Closes this instance.
        /// </summary>
        public void Close()
        {
            // Same cleanup as Dispose. If the finalizer runs later, the disposed flag makes it do
            // nothing.
            this.Dispose(true);
        }

        /// <summary>
        /// Disposes this instance.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            // After an explicit dispose the finalizer has nothing left to do.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Gets the boolean.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of structure Boolean</returns>
        public bool GetBoolean(int i)
        {
            this.ValidateCurrentRowValueIndex(i);
            // Typed getters convert the raw text with the supplied culture, which is invariant by
            // default, so "1.5" parses with a period as the decimal separator. A null cell throws
            // InvalidOperationException before any conversion.
            return Convert.ToBoolean(this._enumerator.Current[i], cultureInfo);
        }

        /// <summary>
        /// Gets the byte.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of type Byte</returns>
        public byte GetByte(int i)
        {
            this.ValidateCurrentRowValueIndex(i);
            return Convert.ToByte(this._enumerator.Current[i], cultureInfo);
        }

        /// <summary>
        /// Gets the bytes.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <param name="fieldOffset">The field offset.</param>
        /// <param name="buffer">The buffer.</param>
        /// <param name="bufferoffset">The bufferoffset.</param>
        /// <param name="length">The length.</param>
        /// <returns> The value of type Int64</returns>
        /// <exception cref="System.ArgumentNullException"></exception>
        public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
        {
            if (buffer == null)
            {
                throw new ArgumentNullException("buffer");
            }

            this.ValidateCurrentRowValueIndex(i);
            // The text is re-encoded with this reader's encoding on every call. With UTF-8, a
            // character such as "é" becomes two bytes, so fieldOffset and the returned count are
            // in bytes, not characters.
            var fieldBytes = this.encoding.GetBytes(this._enumerator.Current[i]);
            if (fieldBytes == null)
            {
                throw new InvalidCastException("Field is not a byte array");
            }

            int idx = (int)fieldOffset;
            int bidx = bufferoffset;
            // Copies at most length bytes, and fewer when the field ends first. For example, a
            // 10-byte field read at offset 4 with length 8 copies 6 bytes and returns 6.
            long count = Math.Min(fieldBytes.Length - fieldOffset, length);
            for (int k = 0; k < count; k++)
            {
                buffer[bidx] = fieldBytes[idx];
                ++idx;
                ++bidx;
            }

            return count;
        }

        /// <summary>
        /// Gets the char.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of structure Char</returns>
        public char GetChar(int i)
        {
            this.ValidateCurrentRowValueIndex(i);
            return Convert.ToChar(this._enumerator.Current[i], cultureInfo);
        }

        /// <summary>
        /// Gets the chars.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <param name="fieldoffset">The fieldoffset.</param>
        /// <param name="buffer">The buffer.</param>
        /// <param name="bufferoffset">The bufferoffset.</param>
        /// <param name="length">The length.</param>
        /// <returns> The value of type Int64</returns>
        /// <exception cref="System.ArgumentNullException"></exception>
        public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
        {
            this.ValidateCurrentRowValueIndex(i);
            if (buffer == null)
            {
                throw new ArgumentNullException("buffer");
            }

            this.ValidateCurrentRowValueIndex(i);
            if (this._enumerator.Current[i] == null)
            {
                throw new InvalidCastException("Field is not a string");
            }

            int idx = (int)fieldoffset;
            int bidx = bufferoffset;
            // Same rule in characters. A 5-character field read at offset 2 with length 10 copies
            // 3 characters and returns 3.
            long count = Math.Min(this._enumerator.Current[i].Length - fieldoffset, length);
            for (int k = 0; k < count; k++)
            {
                buffer[bidx] = this._enumerator.Current[i][idx];
                ++idx;
                ++bidx;
            }

            return count;
        }

        /// <summary>
        /// Gets the data.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of interface IDataReader</returns>
        public IDataReader GetData(int i)
        {
            // Returns this reader itself rather than a nested reader for field i.
            return this;
        }

        /// <summary>
        /// Gets the name of the data type.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of type String</returns>
        public string GetDataTypeName(int i)
        {
            this.ValidateIndex(i);
            // The type name comes from schema position i, not from the file.
            return this.fieldList[i].TypeName;
        }

        /// <summary>
        /// Gets the date time.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of structure DateTime</returns>
        public DateTime GetDateTime(int i)
        {
            this.ValidateCurrentRowValueIndex(i);
            return Convert.ToDateTime(this._enumerator.Current[i], cultureInfo);
        }

        /// <summary>
        /// Gets the decimal.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of structure Decimal</returns>
        public decimal GetDecimal(int i)
        {
            this.ValidateCurrentRowValueIndex(i);
            return Convert.ToDecimal(this._enumerator.Current[i], cultureInfo);
        }

        /// <summary>
        /// Gets the double.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of type Double</returns>
        public double GetDouble(int i)
        {
            this.ValidateCurrentRowValueIndex(i);
            return Convert.ToDouble(this._enumerator.Current[i], cultureInfo);
        }

        /// <summary>
        /// Gets the type of the field.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of type Type</returns>
        public Type GetFieldType(int i)
        {
            this.ValidateIndex(i);
            // Unknown or missing type names map to object.
            return TabularDataTypeHelper.GetFieldType(this.fieldList[i]);
        }

        /// <summary>
        /// Gets the float.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of type Single</returns>
        public float GetFloat(int i)
        {
            this.ValidateCurrentRowValueIndex(i);
            return Convert.ToSingle(this._enumerator.Current[i], cultureInfo);
        }

        /// <summary>
        /// Gets the unique identifier.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of structure Guid</returns>
        public Guid GetGuid(int i)
        {
            this.ValidateCurrentRowValueIndex(i);
            // Parsed from the text without culture. The cell must hold a GUID in a format the Guid
            // constructor accepts.
            return new Guid(this._enumerator.Current[i]);
        }

        /// <summary>
        /// Gets the int16.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of type Int16</returns>
        public short GetInt16(int i)
        {
            this.ValidateCurrentRowValueIndex(i);
            return Convert.ToInt16(this._enumerator.Current[i], cultureInfo);
        }

        /// <summary>
        /// Gets the int32.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of type Int32</returns>
        public int GetInt32(int i)
        {
            this.ValidateCurrentRowValueIndex(i);
            return Convert.ToInt32(this._enumerator.Current[i], cultureInfo);
        }

        /// <summary>
        /// Gets the int64.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of type Int64</returns>
        public long GetInt64(int i)
        {
            this.ValidateCurrentRowValueIndex(i);
            return Convert.ToInt64(this._enumerator.Current[i], cultureInfo);
        }

        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of type String</returns>
        public string GetName(int i)
        {
            this.ValidateIndex(i);
            return this.fieldList[i].Name;
        }

        /// <summary>
        /// Gets the ordinal.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <returns> The value of type Int32</returns>
        public int GetOrdinal(string name)
        {
            return this.csvReader.GetFieldIndex(name);
        }

        /// <summary>
        /// Gets the schema table.
        /// </summary>
        /// <returns> The value of type DataTable</returns>
        public DataTable GetSchemaTable()
        {
            return null;
        }

        /// <summary>
        /// Gets the string.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of type String</returns>
        public string GetString(int i)
        {
            this.ValidateCurrentRowValueIndex(i);
            // Returns the raw text. Null markers such as "none" come back unchanged.
            return this._enumerator.Current[i];
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of type Object</returns>
        public object GetValue(int i)
        {
            this.ValidateCurrentRowIndex(i);
            // Converts to the schema type from GetFieldType: "integer" becomes Int32 and "number"
            // becomes Double. Null markers such as "nil" are not mapped to DBNull here, so a
            // numeric field holding one fails to convert; call IsDBNull first.
            return Convert.ChangeType(this._enumerator.Current[i], this.GetFieldType(i), cultureInfo);
        }

        /// <summary>
        /// Gets the values.
        /// </summary>
        /// <param name="values">The values.</param>
        /// <returns> The value of type Int32</returns>
        /// <exception cref="System.ArgumentNullException"></exception>
        public int GetValues(object[] values)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            this.ValidateCurrentRowIndex(0);
            // Copies no more values than either the array can hold or the current row has, and
            // returns that number.
            int count = Math.Min(values.Length, this._enumerator.Current.Length);
            for (int i = 0; i < count; i++)
            {
                values[i] = this.csvReader[i];
            }

            return count;
        }

        /// <summary>
        /// Determines whether [this instance] [the specified i].
        /// </summary>
        /// <param name="i">The i.</param>
        /// <returns> The value of type Boolean</returns>
        public bool IsDBNull(int i)
        {
            this.ValidateCurrentRowValueIndex(i);
            // True for the markers listed in TabularDataTypeHelper, such as an empty cell or
            // "NULL", compared without regard to case.
            return TabularDataTypeHelper.RepresentsNull(this._enumerator.Current[i]);
        }

        /// <summary>
        /// Nexts the result.
        /// </summary>
        /// <returns> The value of type Boolean</returns>
        public bool NextResult()
        {
            // There is only ever one result set.
            return false;
        }

        /// <summary>
        /// Reads this instance.
        /// </summary>
        /// <returns> The value of type Boolean</returns>
        public bool Read()
        {
            // Read after Close throws rather than returning false.
            this.ValidateIndex(0);
            // Returns false once the records are exhausted.
            return this._enumerator.MoveNext();
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        private void Dispose(bool disposing)
        {
            // Makes a second call a no-op, so calling Close and then Dispose is harmless.
            if (!this._disposed)
            {
                // Other objects are touched only on an explicit dispose. On the finalizer path
                // they may already have been finalized.
                if (disposing)
                {
                    if (this.csvReader != null)
                    {
                        this.csvReader.Dispose();
                        this.csvReader = null;
                    }

                    this._enumerator.Dispose();
                }

                // The field list is released on both paths, including from the finalizer.
                if (this.fieldList != null)
                {
                    this.fieldList.Clear();
                    this.fieldList = null;
                }

                this._disposed = true;
            }
        }

        /// <summary>
        /// Validates the index of the current row.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <exception cref="System.InvalidOperationException">Operation is not valid before data has been read</exception>
        private void ValidateCurrentRowIndex(int i)
        {
            this.ValidateIndex(i);
            // A null Current means Read has not yet produced a row.
            if (this._enumerator.Current == null)
            {
                throw new InvalidOperationException("Operation is not valid before data has been read");
            }
        }

        /// <summary>
        /// Validates the index of the current row value.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <exception cref="System.InvalidOperationException">Value is null. This operation cannot be performed.</exception>
        private void ValidateCurrentRowValueIndex(int i)
        {
            this.ValidateCurrentRowIndex(i);
            // Typed getters reject a null cell from the CSV reader instead of converting it.
            if (this._enumerator.Current[i] == null)
            {
                throw new InvalidOperationException("Value is null. This operation cannot be performed.");
            }
        }

        /// <summary>
        /// Validates the index.
        /// </summary>
        /// <param name="i">The i.</param>
        /// <exception cref="System.InvalidOperationException">Operation is not valid after reader has been closed</exception>
        [SuppressMessage("Microsoft.Usage", "CA2201:DoNotRaiseReservedExceptionTypes", Justification = "Correct exception to raise as specified by IDataReader docs")]
        private void ValidateIndex(int i)
        {
            // A null csvReader is the closed state that Dispose sets.
            if (this.csvReader == null)
            {
                throw new InvalidOperationException("Operation is not valid after reader has been closed");
            }

            if (i < 0 || i > this.fieldList.Count)
            {
                throw new IndexOutOfRangeException("Field index must be greater or equal to zero and less than the field count");
            }
        }

        #endregion Methods
    }
}
