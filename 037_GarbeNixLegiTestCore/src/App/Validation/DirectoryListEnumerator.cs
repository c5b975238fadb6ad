namespace App.Validation
{
    /// <summary>
    /// Exposes the files of a folder as a forward-only data reader, one row per file, with the ten
    /// columns from CreateColumns in a fixed order. Rows appear only after Read returns true.
    /// </summary>
    class DirectoryListEnumerator : System.Data.IDataReader
    {
        #region Members

        // The directory enumeration
        private readonly System.Collections.Generic.IEnumerator<string> _enumerator;

        // The regex
        private readonly System.Text.RegularExpressions.Regex _fileMatchRegex;

        // The current data record
        private object[] _currentRecord;

        // The columns for the grid
        private readonly System.Collections.Generic.IList<GarbeNix.Common.Sql.RowStoreGrid.GridColumn> _columns;

        // Set to true when object is disposed
        private bool _disposed = false;
        #endregion


        /// <summary>
        /// The folder is enumerated lazily, so a missing folder or access error surfaces from
        /// EnumerateFiles or later from Read, not only here.
        /// </summary>
        public DirectoryListEnumerator(string directoryPath, string wildcard, string fileMatch, bool recursive)
        {
            // An empty path is reported as ArgumentNullException as well, not as
            // ArgumentException.
            if (string.IsNullOrEmpty(directoryPath))
                throw new System.ArgumentNullException("directoryPath");
            var search = recursive ? System.IO.SearchOption.AllDirectories : System.IO.SearchOption.TopDirectoryOnly;

            // An empty or null wildcard means every file. The wildcard is matched by the file
            // system, while fileMatch is a regex applied afterwards to the full path.
            var pattern = string.IsNullOrEmpty(wildcard) ? "*.*" : wildcard;

            _enumerator = System.IO.Directory.EnumerateFiles(directoryPath, pattern, search).GetEnumerator();

            _columns = CreateColumns();

            // No regex is built for an empty fileMatch, so every file from the wildcard search is
            // returned.
            if (!string.IsNullOrEmpty(fileMatch))
                _fileMatchRegex = new System.Text.RegularExpressions.Regex(fileMatch);
        }
        #region Fields
        /// <summary>
        /// Column ordinals here must match the value order in CreateRecord; GetOrdinal, GetName and
        /// the typed getters all index both by the same position.
        /// </summary>
        public static System.Collections.Generic.IList<GarbeNix.Common.Sql.RowStoreGrid.GridColumn> CreateColumns()
        {
            return new GarbeNix.Common.Sql.RowStoreGrid.GridColumn[]
            {
                new GarbeNix.Common.Sql.RowStoreGrid.GridColumn(0, "FullPath", typeof(string).FullName),
                new GarbeNix.Common.Sql.RowStoreGrid.GridColumn(1, "FileName", typeof(string).FullName),
                new GarbeNix.Common.Sql.RowStoreGrid.GridColumn(2, "Size", typeof(long).FullName),
                new GarbeNix.Common.Sql.RowStoreGrid.GridColumn(3, "CreatedDate", typeof(System.DateTime).FullName),
                new GarbeNix.Common.Sql.RowStoreGrid.GridColumn(4, "ModifiedDate", typeof(System.DateTime).FullName),
                new GarbeNix.Common.Sql.RowStoreGrid.GridColumn(5, "Archive", typeof(bool).FullName),
                new GarbeNix.Common.Sql.RowStoreGrid.GridColumn(6, "Compressed", typeof(bool).FullName),
                new GarbeNix.Common.Sql.RowStoreGrid.GridColumn(7, "Hidden", typeof(bool).FullName),
                new GarbeNix.Common.Sql.RowStoreGrid.GridColumn(8, "ReadOnly", typeof(bool).FullName),
                new GarbeNix.Common.Sql.RowStoreGrid.GridColumn(9, "System", typeof(bool).FullName)
            };
        }

        /// <summary>
        /// Dates are taken in UTC, so values do not shift with the machine's time zone. Each
        /// attribute flag becomes its own bool column.
        /// </summary>
        private static object[] CreateRecord(System.IO.FileInfo file)
        {
            return new object[]
            {
                file.FullName,
                file.Name,
                file.Length,
                file.CreationTimeUtc,
                file.LastWriteTimeUtc,
                (file.Attributes & System.IO.FileAttributes.Archive) == System.IO.FileAttributes.Archive,
                (file.Attributes & System.IO.FileAttributes.Compressed) == System.IO.FileAttributes.Compressed,
                (file.Attributes & System.IO.FileAttributes.Hidden) == System.IO.FileAttributes.Hidden,
                (file.Attributes & System.IO.FileAttributes.ReadOnly) == System.IO.FileAttributes.ReadOnly,
                (file.Attributes & System.IO.FileAttributes.System) == System.IO.FileAttributes.System
            };
        }
        #endregion

        #region IDataRecord Members

        /// <summary>Returns the name of the column in the column collection by index.</summary>
        /// <param name="i">The index.</param>
        /// <returns>
        /// <see cref="T:System.String"/> with the name of the column.
        /// </returns>
        public string GetName(int i) => _columns[i].ColumnName;

        /// <summary>Returns the type of the column by the specified index.</summary>
        /// <param name="i">The index.</param>
        /// <returns>
        /// <see cref="T:System.String"/> with the type of the column.
        /// </returns>
        public string GetDataTypeName(int i) => _columns[i].TypeName;

        /// <summary>Returns the type of the column by the specified index.</summary>
        /// <param name="i">The index.</param>
        /// <returns>
        /// <see cref="T:System.Type"/> of the column.
        /// </returns>
        public System.Type GetFieldType(int i) => System.Type.GetType(GetDataTypeName(i));

        /// <summary>Returns the value of the column by the specified index.</summary>
        /// <param name="i">The index.</param>
        /// <returns>
        /// Value of the column by the specified index.
        /// </returns>
        public object GetValue(int i)
        {
            ValidateCurrentRecord();

            return _currentRecord[i];
        }

        /// <summary>Gets the values.</summary>
        /// <param name="values">The values.</param>
        /// <returns>
        /// The number of values that were copied to the <paramref name="values"/> array.
        /// </returns>
        public int GetValues(object[] values)
        {
            if (values == null)
                throw new System.ArgumentNullException("values");
            ValidateCurrentRecord();

            // Copies only as many values as both arrays hold. For example, a 4-slot array receives
            // the first four columns and 4 is returned.
            var count = System.Math.Min(_currentRecord.Length, values.Length);

            for (var i = 0; i < count; i++)
                values[i] = _currentRecord[i];

            return count;
        }

        /// <summary>Returns an index in the row data of the specified column.</summary>
        /// <param name="name">The column name.</param>
        /// <returns>
        /// <see cref="T:System.Int32"/> with an index in the row data of the specified column.
        /// </returns>
        public int GetOrdinal(string name)
        {
            if (name == null)
                throw new System.ArgumentNullException("name");

            for (var i = 0; i < _columns.Count; i++)
            {
                // Names match without regard to case, so "filename" finds column 1. An unknown
                // name yields -1 rather than an exception.
                if (string.Equals(name, _columns[i].ColumnName, System.StringComparison.OrdinalIgnoreCase))
                    return i;
            }

            return -1;
        }

        /// <summary>Returns value of the specified column in Boolean format.</summary>
        /// <param name="i">The index.</param>
        /// <returns>Value of the specified column in Boolean format.</returns>
        public bool GetBoolean(int i)
        {
            ValidateCurrentRecord();

            return (bool) _currentRecord[i];
        }

        /// <summary>Returns value of the specified column in byte format.</summary>
        /// <param name="i">The index.</param>
        /// <returns>Value of the specified column in byte format.</returns>
        public byte GetByte(int i)
        {
            ValidateCurrentRecord();

            // No column holds a byte, so this always throws once a row is current. The other
            // unsupported typed getters below follow the same rule.
            throw new System.InvalidCastException();
        }

        /// <summary>Reads a stream of bytes from the specified column offset into the buffer as an array, starting at the given buffer offset.</summary>
        /// <param name="i">The index.</param>
        /// <param name="fieldOffset">The index within the field from which to begin the read operation.</param>
        /// <param name="buffer">The buffer into which to read the stream of bytes.</param>
        /// <param name="bufferoffset">The index for <paramref name="buffer"/> to begin the read operation.</param>
        /// <param name="length">The maximum length to copy into the buffer.</param>
        /// <returns>The actual number of bytes read, or -1 if the value of the column was NULL.</returns>
        public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
        {
            if (buffer == null)
                throw new System.ArgumentNullException("buffer");
            ValidateCurrentRecord();

            throw new System.InvalidCastException();
        }

        /// <summary>Returns value of the specified column in char format.</summary>
        /// <param name="i">The index.</param>
        /// <returns>Value of the specified column in char format.</returns>
        public char GetChar(int i)
        {
            ValidateCurrentRecord();

            throw new System.InvalidCastException();
        }

        /// <summary>Reads a stream of characters from the specified column offset into the buffer as an array, starting at the given buffer offset.</summary>
        /// <param name="i">The index.</param>
        /// <param name="fieldoffset">The index within the row from which to begin the read operation.</param>
        /// <param name="buffer">The buffer into which to read the stream of bytes.</param>
        /// <param name="bufferoffset">The index for <paramref name="buffer"/> to begin the read operation.</param>
        /// <param name="length">The maximum length to copy into the buffer.</param>
        /// <returns>The actual number of characters read.</returns>
        public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
        {
            if (buffer == null)
                throw new System.ArgumentNullException("buffer");
            ValidateCurrentRecord();

            throw new System.InvalidCastException();
        }

        /// <summary>Returns value of the specified column in Guid format.</summary>
        /// <param name="i">The index.</param>
        /// <returns>Value of the specified column in Guid format.</returns>
        public System.Guid GetGuid(int i)
        {
            ValidateCurrentRecord();

            throw new System.InvalidCastException();
        }

        /// <summary>Returns value of the specified column in Int16 format.</summary>
        /// <param name="i">The index.</param>
        /// <returns>Value of the specified column in Int16 format.</returns>
        public short GetInt16(int i)
        {
            ValidateCurrentRecord();

            throw new System.InvalidCastException();
        }

        /// <summary>Returns value of the specified column in Int32 format.</summary>
        /// <param name="i">The index.</param>
        /// <returns>Value of the specified column in Int32 format.</returns>
        public int GetInt32(int i)
        {
            ValidateCurrentRecord();

            throw new System.InvalidCastException();
        }

        /// <summary>Returns value of the specified column in Long format.</summary>
        /// <param name="i">The index.</param>
        /// <returns>Value of the specified column in Long format.</returns>
        public long GetInt64(int i)
        {
            ValidateCurrentRecord();

            // Only the Size column holds a long. Any other column fails the unboxing cast with
            // InvalidCastException.
            return (long) _currentRecord[i];
        }

        /// <summary>Returns value of the specified column in floating-point format.</summary>
        /// <param name="i">The index.</param>
        /// <returns>Value of the specified column in floating-point format.</returns>
        public float GetFloat(int i)
        {
            ValidateCurrentRecord();

            throw new System.InvalidCastException();
        }

        /// <summary>Returns value of the specified column in double-precision floating-point format.</summary>
        /// <param name="i">The index.</param>
        /// <returns>Value of the specified column in double-precision floating-point format.</returns>
        public double GetDouble(int i)
        {
            ValidateCurrentRecord();

            throw new System.InvalidCastException();
        }

        /// <summary>Returns value of the specified column in string format.</summary>
        /// <param name="i">The index.</param>
        /// <returns>Value of the specified column in string format.</returns>
        public string GetString(int i)
        {
            ValidateCurrentRecord();

            return (string) _currentRecord[i];
        }

        /// <summary>Returns value of the specified column in Decimal format.</summary>
        /// <param name="i">The index.</param>
        /// <returns>Value of the specified column in Decimal format.</returns>
        public decimal GetDecimal(int i)
        {
            ValidateCurrentRecord();

            throw new System.InvalidCastException();
        }

        /// <summary>Returns value of the specified column in DateTime format.</summary>
        /// <param name="i">The index.</param>
        /// <returns>Value of the specified column in DateTime format.</returns>
        public System.DateTime GetDateTime(int i)
        {
            ValidateCurrentRecord();

            return (System.DateTime) _currentRecord[i];
        }

        /// <summary>Returns <see langword="this"/>.</summary>
        /// <param name="i">The index.</param>
        /// <returns> Current instance of this class.</returns>
        public System.Data.IDataReader GetData(int i) => this;

        /// <summary>Return whether the specified column has null value.</summary>
        /// <param name="i">The index.</param>
        /// <returns><see langword="true"/> if the specified column is equivalent to DBNull; otherwise, <see langword="false"/>.</returns>
        public bool IsDBNull(int i) => false;

        /// <summary>Returns the number of columns in the row data.</summary>
        /// <value>The number of columns.</value>
        public int FieldCount => _columns.Count;

        /// <summary>Returns the value in the specified index.</summary>
        /// <param name="i">The column index.</param>
        /// <returns>Value by specified index.</returns>
        object System.Data.IDataRecord.this[int i]
        {
            get
            {
                ValidateCurrentRecord();

                return _currentRecord[i];
            }
        }

        /// <summary>Return the value of the specified column.</summary>
        /// <param name="name">The name of the column.</param>
        /// <returns>The value of the specified column.</returns>
        object System.Data.IDataRecord.this[string name]
        {
            get
            {
                ValidateCurrentRecord();

                var i = GetOrdinal(name);
                // The string indexer, unlike GetOrdinal, throws for an unknown name instead of
                // returning -1.
                if (i >= 0)
                    return _currentRecord[i];

                throw new System.ArgumentOutOfRangeException("name",
                    string.Format(
                        System.Globalization.CultureInfo.CurrentCulture,
                        GarbeNix.LegiTest.Core.Properties.Strings.
                            DirectoryListEnumerator_IDataRecord_this_Could_not_find_the_field_named___0__,
                        name));
            }
        }

        /// <summary>Validates that the current record is not null.</summary>
        /// <exception cref="T:System.InvalidOperationException">
        /// <see cref="M:System.Data.IDataReader.Read"/> was not called.
        /// </exception>
        private void ValidateCurrentRecord()
        {
            // The record stays null until the first successful Read. After Read returns false, the
            // last record is kept and is still readable.
            if (_currentRecord == null)
                throw new System.InvalidOperationException();
        }
        #endregion

        #region IDataReader Members

        /// <summary>Closes the DataReader.</summary>
        public void Close()
        {
        }

        /// <summary>Schema information is not supported.</summary>
        /// <returns>
        /// Never returns.
        /// </returns>
        /// <exception cref="T:System.NotSupportedException">Always thrown.</exception>
        public System.Data.DataTable GetSchemaTable() => throw new System.NotSupportedException();

        /// <summary>Advances the data reader to the next result, when reading the results of batch SQL statements.</summary>
        /// <returns>Always <see langword="false"/></returns>
        public bool NextResult() => false;

        /// <summary>Advances the data reader to the next record.</summary>
        /// <returns><see langword="true"/> if there are more rows; otherwise <see langword="false"/>.</returns>
        public bool Read()
        {
            // The first MoveNext covers the case of no files at all. The loop below then skips
            // paths the regex rejects, ending with false when none remain.
            if (!_enumerator.MoveNext())
                return false;

            if (_fileMatchRegex != null)
            {
                // The regex is tested against the full path, not just the file name, so patterns
                // must allow for the folder part.
                while (!_fileMatchRegex.IsMatch(_enumerator.Current))
                {
                    if (!_enumerator.MoveNext())
                        return false;
                }
            }
            // FileInfo is read at this moment, so a file removed between enumeration and here
            // gives values for a file that no longer exists.
            _currentRecord = CreateRecord(
                new System.IO.FileInfo(_enumerator.Current));

            return true;
        }

        /// <summary>Return a constant value equal to 0.</summary>
        /// <value><see langword="0"/></value>
        public int Depth => 0;
        /// <summary>Return a constant value equal to <see langword="false"/>.</summary>
        /// <value><see langword="false"/></value>
        public bool IsClosed => false;

        /// <summary>Return a constant value equal to 0.</summary>
        /// <value><see langword="0"/></value>
        public int RecordsAffected => 0;
        #endregion

        #region IDisposable Members

        /// <summary>Releases unmanaged resources and performs other cleanup operations.</summary>
        ~DirectoryListEnumerator()
        {
            Dispose(false);
        }

        /// <summary>Releases unmanaged resources and performs other cleanup operations before the <see cref="T:System.Data.IDataReader"/> implementing class is reclaimed by garbage collection.</summary>
        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }

        // Dispose(bool disposing) executes in two distinct scenarios.
        // If disposing equals true, the method has been called directly
        // or indirectly by a user's code. Managed and unmanaged resources
        // can be disposed.
        // If disposing equals false, the method has been called by the
        // runtime from inside the finalizer and you should not reference
        // other objects. Only unmanaged resources can be disposed.
        /// <summary>Releases the unmanaged resources used by the this class and optionally releases the managed resources.</summary>
        /// <param name="disposing"><see langword="true"/> if this method is called from <see cref="M:System.Data.IDataReader.Dispose"/>; otherwise, <see langword="false"/> if this method is called from the destructor.</param>
        protected virtual void Dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if (!_disposed)
            {
                // If disposing equals true, dispose all managed
                // and unmanaged resources.
                if (disposing)
                {
                    // Dispose managed resources.
                    _enumerator.Dispose();
                }
                // Setting the flag makes repeated Dispose calls harmless; the enumerator is
                // disposed only once.
                _disposed = true;
            }
        }
        #endregion
    }
}
