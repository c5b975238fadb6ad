#define CODE_ANALYSIS

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.FileHandling.Properties;

namespace GarbeNix.Common.FileHandling {
    /// <summary>
    /// A data reader over the rows of a flat file.
    /// </summary>
    public sealed class FlatFileDataReader : IDataReader {
        private IEnumerator<IList<string>> _enumerator;
        private readonly IList<FlatFileColumn> _fileColumns;
        private readonly Encoding _fileEncoding;
        private readonly CultureInfo _culture;
        private readonly bool _treatEmptyAsNull;
        private readonly List<TypeConverter> _converters;
        private bool _read;
        private int _rowsReturned;
        private bool _disposed;

        /// <summary>
        /// Initializes a new instance of the <see cref="FlatFileDataReader"/> class.
        /// </summary>
        /// <param name="textReaderFactory">The text reader factory method.</param>
        /// <param name="fileInformation">The file information.</param>
        public FlatFileDataReader(Func<TextReader> textReaderFactory, DelimitedFileInformation fileInformation)
            :
            this(textReaderFactory, fileInformation, CultureInfo.InvariantCulture, Encoding.UTF8, false) {}

        /// <summary>
        /// Initializes a new instance of the <see cref="FlatFileDataReader" /> class.
        /// </summary>
        /// <param name="textReaderFactory">The text reader factory method.</param>
        /// <param name="fileInformation">The file information.</param>
        /// <param name="cultureInfo">The culture information.</param>
        /// <param name="encoding">The file encoding.</param>
        /// <param name="treatEmptyAsNull">if set to <see langword="true"/>, [treat empty as null].</param>
        public FlatFileDataReader(Func<TextReader> textReaderFactory, DelimitedFileInformation fileInformation, CultureInfo cultureInfo, Encoding encoding, bool treatEmptyAsNull)
            :
            this(CreateReader(textReaderFactory, fileInformation), cultureInfo, encoding, treatEmptyAsNull, fileInformation?.LinesToSkip ?? 0, fileInformation?.HasHeaders ?? false, fileInformation?.Columns) {}

        /// <summary>
        /// Builds the delimited row source from the delimiter and quote stored in the file
        /// information.
        /// </summary>
        private static DelimitedFileReader CreateReader(Func<TextReader> textReaderFactory, DelimitedFileInformation fileInformation) {
            if (textReaderFactory == null) {
                throw new ArgumentNullException(nameof(textReaderFactory));
            }

            if (fileInformation == null) {
                throw new ArgumentNullException(nameof(fileInformation));
            }

            return new DelimitedFileReader(fileInformation.Delimiter, fileInformation.Quote, textReaderFactory);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FlatFileDataReader" /> class.
        /// </summary>
        /// <param name="textReaderFactory">The text reader factory method.</param>
        /// <param name="fileInformation">The file information.</param>
        /// <param name="cultureInfo">The culture information.</param>
        /// <param name="encoding">The file encoding.</param>
        /// <param name="treatEmptyAsNull">if set to <see langword="true"/>, [treat empty as null].</param>
        public FlatFileDataReader(Func<TextReader> textReaderFactory, FlatFileInformation fileInformation, CultureInfo cultureInfo, Encoding encoding, bool treatEmptyAsNull)
            :
            this(CreateReader(textReaderFactory, fileInformation), cultureInfo, encoding, treatEmptyAsNull, fileInformation?.LinesToSkip ?? 0, fileInformation?.HasHeaders ?? false, fileInformation?.Columns) {}

        private static FixedWidthFileReader CreateReader(Func<TextReader> textReaderFactory, FlatFileInformation fileInformation) {
            if (textReaderFactory == null) {
                throw new ArgumentNullException(nameof(textReaderFactory));
            }

            if (fileInformation == null) {
                throw new ArgumentNullException(nameof(fileInformation));
            }

            // Column widths are read from the columns in order, so the column order must match the
            // layout of the file.
            return new FixedWidthFileReader(fileInformation.Columns.Select(x => x.Width).ToList(), textReaderFactory, fileInformation.FileType);
        }

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is correct.")]
        private FlatFileDataReader(IEnumerable<IList<string>> reader, CultureInfo cultureInfo, Encoding encoding, bool treatEmptyAsNull, int linesToSkip, bool hasHeaders, IList<FlatFileColumn> columns) {
            if (cultureInfo == null) {
                throw new ArgumentNullException(nameof(cultureInfo));
            }

            if (encoding == null) {
                throw new ArgumentNullException(nameof(encoding));
            }

            // The enumerator is created here, and reading through it begins during construction.
            _enumerator = reader.GetEnumerator();

            // Skipped lines and the header row are consumed before the first Read, so the first
            // Read returns the first data row. The results of MoveNext are ignored, so a file
            // shorter than this is not reported.
            for (var i = 0; i < linesToSkip; i++) {
                _enumerator.MoveNext();
            }

            if (hasHeaders) {
                _enumerator.MoveNext();
            }

            // One converter is built for each column's SelectedType, indexed the same way as the
            // columns. If columns is null, this line throws.
            _converters = columns.Select(x => x.SelectedType).Select(TypeDescriptor.GetConverter).ToList();

            _fileColumns = columns;
            _culture = cultureInfo;
            _treatEmptyAsNull = treatEmptyAsNull;
            _fileEncoding = encoding;
        }

        /// <summary>
        /// Maximum number of rows to return
        /// </summary>
        public int RowLimit { get; set; }

        /// <summary>
        /// Checks whether the <see cref="_enumerator"/> is pointing at a row thus enabling the retrieval of any values.
        /// </summary>
        private void ValidateCurrentRow() {
            // Values are available only after Read has been called and the enumerator is
            // positioned on a row.
            if (_enumerator.Current == null || !_read) {
                throw new InvalidOperationException(Strings.FlatFileDataReader_ValidateCurrentRow_Operation_is_not_valid_before_data_has_been_read);
            }
        }

        private void ValidateCurrentRowValueIndex(int i) {
            ValidateCurrentRow();

            // Typed getters refuse null or empty cells even when empty cells are treated as null,
            // because they cannot return DBNull.
            if (string.IsNullOrEmpty(_enumerator.Current[i])) {
                throw new InvalidOperationException(Strings.FlatFileDataReader_ValidateCurrentRowValueIndex_Value_is_null__This_operation_cannot_be_performed_);
            }
        }

        /// <summary>
        /// Gets the name of the specified column.
        /// </summary>
        /// <param name="i">The ordinal position (zero based) of the column.</param>
        /// <returns>
        /// The name of the column.
        /// </returns>
        public string GetName(int i) {
            return _fileColumns[i].ColumnName;
        }

        /// <summary>
        /// Gets the underlying provider specific type name of the column value.
        /// </summary>
        /// <param name="i">The ordinal position (zero based) of the column.</param>
        /// <returns>
        /// The underlying type name of the column value.
        /// </returns>
        public string GetDataTypeName(int i) {
            return GetFieldType(i).Name;
        }

        /// <summary>
        /// Gets the type of the column value.
        /// </summary>
        /// <param name="i">The ordinal position (zero based) of the column.</param>
        /// <returns>
        /// The type of the column value.
        /// </returns>
        public Type GetFieldType(int i) {
            return _fileColumns[i].SelectedType;
        }

        /// <summary>
        /// Gets the value of the column.
        /// </summary>
        /// <param name="i">The ordinal position (zero based) of the column.</param>
        /// <returns>
        /// The value of the column.
        /// </returns>
        public object GetValue(int i) {
            ValidateCurrentRow();

            // The index is used on the raw row, so a row with fewer fields than columns throws
            // here.
            string val = _enumerator.Current[i];

            // Without treat-empty-as-null, an empty cell is passed to the converter, which can
            // fail and end up as a FormatException.
            if (string.IsNullOrEmpty(val) && _treatEmptyAsNull) {
                return DBNull.Value;
            }

            try {
                // Conversion uses the reader's culture, so for example "1,5" becomes 1.5 under a
                // culture that uses the comma as the decimal separator.
                return _converters[i].ConvertFrom(null, _culture, val);
            }
            catch (Exception ex) {
                throw new FormatException(string.Format(CultureInfo.CurrentCulture, Strings.FlatFileDataReader_GetValue_Error_while_trying_to_convert_value___0___to_type___1___for_column___2__, val, GetFieldType(i), GetName(i)), ex);
            }
        }

        /// <summary>
        /// Fills an array with all the values from the corrent command or row.
        /// </summary>
        /// <param name="values">
        /// The array where the values are stored.
        /// </param>
        /// <returns>
        /// The number of items in the array after filling it.
        /// </returns>
        public int GetValues(object[] values) {
            if (values == null) {
                throw new ArgumentNullException(nameof(values));
            }

            ValidateCurrentRow();

            // The count is limited by the current row's field count, not by FieldCount, so short
            // rows fill fewer slots.
            var max = Math.Min(values.Length, _enumerator.Current.Count);
            for (var i = 0; i < max; i++) {
                values[i] = GetValue(i);
            }

            return max;
        }

        /// <summary>
        /// Gets the ordinal of a column given its name (case insensitive).
        /// </summary>
        /// <param name="name">The name of the column.</param>
        /// <returns>
        /// The ordinal of the column.
        /// </returns>
        public int GetOrdinal(string name) {
            for (var i = 0; i < _fileColumns.Count; i++) {
                if (string.Equals(_fileColumns[i].ColumnName, name, StringComparison.OrdinalIgnoreCase)) {
                    return i;
                }
            }
            // An unknown name gives -1, not an exception, and the name indexer then passes -1 on
            // to GetValue.
            return -1;
        }

        /// <summary>
        /// Gets the value of the column as a Boolean.
        /// </summary>
        /// <param name="i">The ordinal position (zero based) of the column.</param>
        /// <returns>
        /// The value of the column.
        /// </returns>
        public bool GetBoolean(int i) {
            ValidateCurrentRowValueIndex(i);

            // The cast unboxes and succeeds only when the column's SelectedType matches exactly.
            // The other typed getters behave the same way.
            return (bool) GetValue(i);
        }

        /// <summary>
        /// Retrieves the byte value from the column.
        /// </summary>
        /// <param name="i">The index (zero based) of the column.</param>
        /// <returns>
        /// The byte value from the column.
        /// </returns>
        public byte GetByte(int i) {
            ValidateCurrentRowValueIndex(i);

            return (byte) GetValue(i);
        }

        /// <summary>
        /// Reads a stream of bytes from the specified column offset into the buffer as an array, starting at the given buffer offset.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <param name="fieldOffset">The index within the field from which to begin the read operation.</param>
        /// <param name="buffer">The buffer into which to read the stream of bytes.</param>
        /// <param name="bufferoffset">The index for buffer to begin the read operation.</param>
        /// <param name="length">The maximum length to copy into the buffer.</param>
        /// <returns>
        /// The actual number of bytes read.
        /// </returns>
        public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length) {
            if (buffer == null) {
                throw new ArgumentNullException(nameof(buffer));
            }

            ValidateCurrentRowValueIndex(i);

            // Bytes come from encoding the cell text with the reader's encoding, not from raw
            // bytes in the file.
            var byteBuff = _fileEncoding.GetBytes(_enumerator.Current[i]);

            var inIndex = (int) fieldOffset;
            var outIndex = bufferoffset;

            // The count is the bytes remaining after fieldOffset, capped at length. For example,
            // 10 bytes with an offset of 4 and a length of 100 copies 6.
            var cnt = Math.Min(byteBuff.Length - fieldOffset, length);
            for (var index = 0; index < cnt; index++) {
                buffer[outIndex] = byteBuff[inIndex];
                inIndex++;
                outIndex++;
            }

            return cnt;
        }

        /// <summary>
        /// Retrieves the character value from the column.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// The character value from the column.
        /// </returns>
        public char GetChar(int i) {
            ValidateCurrentRowValueIndex(i);

            // The empty check above means a character is always present, so the first character of
            // the cell is returned.
            return _enumerator.Current[i].FirstOrDefault();
        }

        /// <summary>
        /// Reads a stream of characters from the specified column offset into the buffer as an array, starting at the given buffer offset.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <param name="fieldoffset">The index within the row from which to begin the read operation.</param>
        /// <param name="buffer">The buffer into which to write the streamed data.</param>
        /// <param name="bufferoffset">The index within the buffer where the write operation is to begin.</param>
        /// <param name="length">The maximum number of characters to read.</param>
        /// <returns>
        /// The actual number of characters read.
        /// </returns>
        public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length) {
            if (buffer == null) {
                throw new ArgumentNullException(nameof(buffer));
            }

            ValidateCurrentRowValueIndex(i);

            var inIndex = (int) fieldoffset;
            var outIndex = bufferoffset;
            var str = _enumerator.Current[i];

            // For example, "hello" with an offset of 1 and a length of 3 copies "ell".
            var cnt = Math.Min(str.Length - fieldoffset, length);
            for (var index = 0; index < cnt; index++) {
                buffer[outIndex] = str[inIndex];
                inIndex++;
                outIndex++;
            }

            return cnt;
        }

        /// <summary>
        /// Retrieves the globally unique identifier (GUID) value from the column.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// The globally unique identifier (GUID) value from the column.
        /// </returns>
        public Guid GetGuid(int i) {
            ValidateCurrentRowValueIndex(i);

            return (Guid) GetValue(i);
        }

        /// <summary>
        /// Retrieves the 16-bit signed integer value from the column.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// The 16-bit signed integer value from the column.
        /// </returns>
        public short GetInt16(int i) {
            ValidateCurrentRowValueIndex(i);

            return (short) GetValue(i);
        }

        /// <summary>
        /// Retrieves the 32-bit signed integer value from the column.
        /// </summary>
        /// <param name="i">The index zero-based column ordinal.</param>
        /// <returns>
        /// The 32-bit signed integer value from the column.
        /// </returns>
        public int GetInt32(int i) {
            ValidateCurrentRowValueIndex(i);

            return (int) GetValue(i);
        }

        /// <summary>
        /// Retrieves the 64-bit signed integer value from the column.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// The 64-bit signed integer value from the column.
        /// </returns>
        public long GetInt64(int i) {
            ValidateCurrentRowValueIndex(i);

            return (long) GetValue(i);
        }

        /// <summary>
        /// Retrieves the single-precision floating-point number value from the column.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// The single-precision floating-point number value from the column.
        /// </returns>
        public float GetFloat(int i) {
            ValidateCurrentRowValueIndex(i);

            return (float) GetValue(i);
        }

        /// <summary>
        /// Retrieves the double-precision floating-point number value from the column.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// The double-precision floating-point number value from the column.
        /// </returns>
        public double GetDouble(int i) {
            ValidateCurrentRowValueIndex(i);

            return (double) GetValue(i);
        }

        /// <summary>
        /// Retrieves the string value from the column.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// The string value from the column.
        /// </returns>
        public string GetString(int i) {
            ValidateCurrentRow();

            // Only the row check is made here, so empty or null cells are returned as they are,
            // not refused.
            return _enumerator.Current[i];
        }

        /// <summary>
        /// Retrieves the fixed-position numeric value from the column.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// The fixed-position numeric value from the column.
        /// </returns>
        public decimal GetDecimal(int i) {
            ValidateCurrentRowValueIndex(i);

            return (decimal) GetValue(i);
        }

        /// <summary>
        /// Retrieves the date and time data value from the column.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// The date and time data value from the column.
        /// </returns>
        public DateTime GetDateTime(int i) {
            ValidateCurrentRowValueIndex(i);

            return (DateTime) GetValue(i);
        }

        /// <summary>
        /// Returns an <see cref="T:System.Data.IDataReader"/> for the specified column ordinal.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// An <see cref="T:System.Data.IDataReader"/> instance which is a reader of the column.
        /// </returns>
        public IDataReader GetData(int i) {
            return this;
        }

        /// <summary>
        /// Gets a value indicating whether the column contains non-existent or missing values.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// 	<c>true</c> if the specified column value is equivalent to <see cref="T:System.DBNull"/>; otherwise <c>false</c>.
        /// </returns>
        public bool IsDBNull(int i) {
            // Empty text counts as DBNull whatever the treat-empty-as-null setting is; there is no
            // check that Read has been called.
            return string.IsNullOrEmpty(_enumerator.Current[i]);
        }

        /// <summary>
        /// Gets the number of columns in the current row.
        /// </summary>
        public int FieldCount {
            get {
                // The column count comes from the file description, not from the current row.
                return _fileColumns.Count;
            }
        }

        /// <summary>
        /// Gets the <see cref="System.Object"/> with the specified index.
        /// </summary>
        /// <value></value>
        public object this[int i] {
            get {
                return GetValue(i);
            }
        }

        /// <summary>
        /// Gets the <see cref="System.Object"/> with the specified name.
        /// </summary>
        /// <value></value>
        public object this[string name] {
            get {
                return GetValue(GetOrdinal(name));
            }
        }

        /// <summary>
        /// Closes this instance and releases the underlying row enumerator.
        /// </summary>
        public void Close() {
            Dispose(true);
        }

        /// <summary>
        /// Returns a <see cref="T:System.Data.DataTable"/> that describes the column metadata of the <see cref="T:System.Data.IDataReader"/>.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.Data.DataTable"/> that describes the column metadata.
        /// </returns>
        public DataTable GetSchemaTable() {
            return null;
        }

        /// <summary>
        /// Always returns false because this data reader does not support multiple rowsets.
        /// </summary>
        /// <returns>
        /// false.
        /// </returns>
        public bool NextResult() {
            return false;
        }

        /// <summary>
        /// Advances the <see cref="T:System.Data.IDataReader"/> to the next record.
        /// </summary>
        /// <returns>
        /// true if there are more rows; otherwise, false.
        /// </returns>
        public bool Read() {
            // Marks that reading has started, even when the row limit stops the read.
            _read = true;
            // 0 = no limit
            if (RowLimit > 0 && _rowsReturned >= RowLimit) {
                return false;
            }
            _rowsReturned++;
            return _enumerator.MoveNext();
        }

        /// <summary>
        /// This method always returns 0.
        /// </summary>
        /// <value></value>
        public int Depth {
            get {
                return 0;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the data reader is closed.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance is closed; otherwise, <c>false</c>.
        /// </value>
        public bool IsClosed {
            get {
                // Only a managed Dispose sets the enumerator to null, so a reader that has been
                // finalized is not reported as closed.
                return (_enumerator == null);
            }
        }

        /// <summary>
        /// This method always returns 0.
        /// </summary>
        /// <value></value>
        public int RecordsAffected {
            get {
                return 0;
            }
        }

        /// <summary>
        /// Gets the text encoding for the file.
        /// </summary>
        public Encoding Encoding {
            get {
                return _fileEncoding;
            }
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="FlatFileDataReader"/> class.
        /// </summary>
        ~FlatFileDataReader() {
            // do not re-create Dispose clean-up code here
            Dispose(false);
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose() {
            Dispose(true);
            // Disposal has already released the enumerator, so finalization is suppressed.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        private void Dispose(bool disposing) {
            // The flag makes repeated Close or Dispose calls harmless.
            if (_disposed == false) {
                if (disposing) {
                    // The enumerator is released only on the managed path, because on the
                    // finalizer path it may already have been collected.
                    _enumerator.Dispose();
                    _enumerator = null;
                }
                _disposed = true;
            }
        }
    }
}
