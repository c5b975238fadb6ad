using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using GarbeNix.Common.Rest.Unpackers;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.Common.Rest
{
    /// <summary>
    /// Converts the JSON data into a sql data reader
    /// </summary>
    public class RestDataReader : IDataReader
    {
        /// <summary>
        /// The cursor fields configure paging; ReadFromEndpoint and Read use them to decide when to
        /// request the next page.
        /// </summary>
        private readonly IRestConnection _connection;
        private readonly string _endpointUrl;
        private readonly string _contentType;
        private readonly string _rootPath;
        private readonly string _postData;
        private readonly string _cursorValueTokenPath;
        private readonly string _cursorQueryStringParameter;
        private readonly string _cursorFinishedValue;
        private readonly bool _isCursorValueUrl;

        /// <summary>
        /// Maps column name to ordinal. _columnIndexes holds the reverse map, and both are built
        /// from the same list order, so they stay inverse to each other.
        /// </summary>
        private readonly Dictionary<string, int> _columns;
        private readonly Dictionary<int, string> _columnIndexes;
        private readonly IList<RestColumn> _restColumns;
        private readonly IList<RestRequestHeader> _headers;
        private readonly WebRequestMethod _httpRequestMethod;
        /// <summary>
        /// Built once, from the schema table, on the first GetFieldType call; its order matches
        /// _restColumns.
        /// </summary>
        private Type[] _fieldTypes;
        /// <summary>
        /// Stays null until the first Read, so value lookups before then return null rather than
        /// throwing.
        /// </summary>
        private Dictionary<string, object> _currentRecord;
        private IList<Dictionary<string, object>> _results;
        private int _currentIndex;
        private bool _isEof;
        private string _currentCursor = string.Empty;
        /// <summary>
        /// The previous page's cursor, kept to detect the API sending the same cursor twice in a
        /// row.
        /// </summary>
        private string _lastCursor = string.Empty;
        private bool _hasStartedRead;
        private readonly IUnpacker _unpacker;
        private bool _disposed;
        private readonly Dictionary<string, string> _unpackerColumns;

        // holds the reusable schema table
        private DataTable _tableSchema;

        /// <summary>
        /// Instantiates the data reader that will be used to 
        /// build a SQL data table
        /// </summary>
        /// <param name="connection">Connection to the API endpoint</param>
        /// <param name="endpointUrl">API endpoint to query</param>
        /// <param name="postData">Form POST data that will be included in the post.  Ignored if the request type is anything other than a POST.</param>
        /// <param name="contentType">Content type of form inputs.   Ignored if the request type is anything other than a POST.</param>
        /// <param name="columns">Collection of columns with their name and token</param>
        /// <param name="resultsReturnFormat">Data format returned by the API (JSON, XML, etc.)</param>
        /// <param name="rootPath">JSON or XML path to the root node</param>
        /// <param name="cursorValueTokenPath">JSON or XML path to the cursor token node</param>
        /// <param name="cursorQueryStringParameter">Query string parameter wih the cursor value into</param>
        /// <param name="cursorFinishedValue">Value the API returns when there are no more cursors</param>
        /// <param name="isCursorValueUrl">If the cursor value should be used in the next url request</param>
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "1#")]
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        public RestDataReader(IRestConnection connection,
            string endpointUrl,
            string postData,
            string contentType,
            IList<RestColumn> columns,
            WebRequestMethod httpRequestMethod,
            ApiReturnFormat resultsReturnFormat,
            string rootPath,
            string cursorValueTokenPath,
            string cursorQueryStringParameter,
            string cursorFinishedValue,
            bool isCursorValueUrl,
            IList<RestRequestHeader> headers)
        {
            // postData, contentType, the cursor settings and headers may be null; only these four
            // arguments are required.
            if (connection == null)
            {
                throw new ArgumentNullException("connection");
            }
            if (String.IsNullOrEmpty(endpointUrl))
            {
                throw new ArgumentNullException("endpointUrl");
            }
            if (columns == null)
            {
                throw new ArgumentNullException("columns");
            }
            if (rootPath == null)
            {
                throw new ArgumentNullException("rootPath");
            }

            _connection = connection;
            _endpointUrl = endpointUrl;
            _contentType = contentType;
            _restColumns = columns;
            _postData = postData;
            _httpRequestMethod = httpRequestMethod;
            _rootPath = rootPath;
            _cursorValueTokenPath = cursorValueTokenPath;
            _cursorQueryStringParameter = cursorQueryStringParameter;
            _cursorFinishedValue = cursorFinishedValue;
            _isCursorValueUrl = isCursorValueUrl;
            _rootPath = rootPath;
            _headers = headers;
            _unpacker = UnpackerFactory.GetUnpacker(resultsReturnFormat);
            // ToDictionary throws ArgumentException on a repeated name, so column names must be
            // unique across the list.
            _columns = BuildColumns(columns);
            _columnIndexes = BuildColumnIndexes(columns);
            // Column name to token path, handed to the unpacker on every page so each row
            // dictionary is keyed by column name.
            _unpackerColumns = columns.ToDictionary(y => y.Name, y => y.TokenPath);
        }

        /// <summary>
        /// Ordinals follow list order, because ToDictionary visits the elements in order and bumps
        /// the counter once each. For example, [Id, Name] gives Id=0 and Name=1.
        /// </summary>
        private static Dictionary<string, int> BuildColumns(IList<RestColumn> columns)
        {
            var index = 0;
            return columns.ToDictionary(x => x.Name, x => index++);
        }

        private static Dictionary<int, string> BuildColumnIndexes(IList<RestColumn> columns)
        {
            var index = 0;
            return columns.ToDictionary(x => index++, x => x.Name);
        }

        /// <summary>
        /// Gets the name for the field to find.
        /// </summary>
        /// <param name="i">The index of the field to find.</param>
        /// <returns>
        /// The name of the field or the empty string (""), if there is no value to return.
        /// </returns>
        public string GetName(int i)
        {
            // Reads the configured list directly, so an ordinal outside 0..FieldCount-1 throws
            // ArgumentOutOfRangeException.
            return _restColumns[i].Name;
        }

        /// <summary>
        /// Gets the data type information for the specified column.
        /// </summary>
        /// <param name="i">The index of the field to find.</param>
        /// <returns>
        /// The data type information for the specified field.
        /// </returns>
        public string GetDataTypeName(int i)
        {            
            // This is the CLR type name, for example "System.Int32", not a SQL type name.
            return _restColumns[i].DataType.ToString();            
        }

        /// <summary>
        /// Gets the data type of the specified column.
        /// </summary>
        /// <param name="i">The index of the field to find.</param>
        /// <returns>
        /// The data type of the specified column.
        /// </returns>
        public Type GetFieldType(int i)
        {
            if (_fieldTypes == null)
            {
                _fieldTypes = GetSchemaTable().Columns.Cast<DataColumn>().Select(column => column.DataType).ToArray();
            }

            return _fieldTypes[i];
        }

        /// <summary>
        /// Return whether the specified field is set to null.
        /// </summary>
        /// <param name="i">Index of the field to find.</param>
        /// <returns>
        /// true if the specified field is set to null; otherwise, false.
        /// </returns>
        public bool IsDBNull(int i)
        {
            // Checks the converted value from GetValue, so a missing or empty token in a
            // non-string column reports null.
            return GetValue(i) == DBNull.Value;
        }

        /// <summary>
        /// Gets the number of columns in the current row.
        /// </summary>
        /// <returns>
        /// When not positioned in a valid recordset, 0; otherwise, the number of columns in the current record. The default is -1.
        /// </returns>
        public int FieldCount
        {
            // Comes from the configured columns, so it is the same before the first Read and after
            // the last.
            get { return _columns.Count; }
        }

        /// <summary>
        /// Gets the value of the specified column.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// The value of the specified column.
        /// </returns>
        public object this[int i]
        {
            get { return GetValueFromIndex(i); }
        }

        /// <summary>
        /// Gets the value of the specified column.
        /// </summary>
        /// <param name="name">The name of the column.</param>
        /// <returns>
        /// The value of the specified column.
        /// </returns>
        public object this[string name]
        {
            get
            {
                if (name == null)
                {
                    throw new ArgumentNullException("name");
                }

                // Looks the name up in the current row's dictionary; an unknown name throws
                // KeyNotFoundException.
                return _currentRecord[name];
            }
        }

        /// <summary>
        /// Gets the column located at the specified index.
        /// </summary>
        /// <param name="i">The zero-based index of the column to get.</param>
        /// <returns>
        /// The column located at the specified index as an <see cref="T:System.Object"/>.
        /// </returns>
        public object GetValue(int i)
        {
            var value = GetValueFromIndex(i);
            var fieldType = GetFieldType(i);

            // Null or empty text becomes DBNull for every column except strings. For example, ""
            // in an Int32 column gives DBNull, while "" in a String column stays "".
            if (string.IsNullOrEmpty(Convert.ToString(value, CultureInfo.InvariantCulture)) && fieldType != typeof(string))
            {
                return DBNull.Value;
            }

            // Guid is handled separately because Convert.ChangeType cannot turn a string into a
            // Guid.
            if (fieldType == typeof(Guid))
            {
                return new Guid(value.ToString());
            }

            // Uses the invariant culture, so "1.5" reads as 1.5 under any thread culture. The
            // typed getters below use the current culture instead.
            return Convert.ChangeType(value, fieldType, CultureInfo.InvariantCulture);
        }

        private object GetValueFromIndex(int i)
        {
            // The ordinal is mapped to a column name, and the name is then looked up in the
            // current row.
            return _currentRecord != null ? _currentRecord[_columnIndexes[i]] : null;
        }

        public int GetValues(object[] values)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Return the index of the named field.
        /// </summary>
        /// <param name="name">Name of the field to find.</param>
        /// <returns>
        /// The index of the named field.
        /// </returns>
        public int GetOrdinal(string name)
        {
            // An unknown name throws KeyNotFoundException.
            return _columns[name];
        }

        /// <summary>
        /// Gets the value of the specified column as a Boolean.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// The value of the column.
        /// </returns>
        public bool GetBoolean(int i)
        {
            // The typed getters convert the raw value without the DBNull handling of GetValue. A
            // null value gives false here, 0 from the numeric getters, DateTime.MinValue from
            // GetDateTime and "" from GetString.
            return Convert.ToBoolean(GetValueFromIndex(i), CultureInfo.CurrentCulture);
        }

        /// <summary>
        /// Gets the value of the specified column as a byte.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// The value of the column.
        /// </returns>
        public byte GetByte(int i)
        {
            return Convert.ToByte(GetValueFromIndex(i), CultureInfo.CurrentCulture);
        }

        public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Gets the value of the specified column as a single character.
        /// </summary>
        /// <param name="i">The zero-based column ordinal.</param>
        /// <returns>
        /// The value of the column.
        /// </returns>
        public char GetChar(int i)
        {
            return Convert.ToChar(GetValueFromIndex(i), CultureInfo.CurrentCulture);
        }

        public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Gets the GUID value of the specified field.
        /// </summary>
        /// <param name="i">The index of the field to find.</param>
        /// <returns>
        /// The GUID value of the specified field.
        /// </returns>
        public Guid GetGuid(int i)
        {
            // A null value becomes "", and new Guid("") throws FormatException.
            return new Guid(Convert.ToString(GetValueFromIndex(i), CultureInfo.CurrentCulture));
        }

        /// <summary>
        /// Gets the 16-bit signed integer value of the specified field.
        /// </summary>
        /// <param name="i">The index of the field to find.</param>
        /// <returns>
        /// The 16-bit signed integer value of the specified field.
        /// </returns>
        public short GetInt16(int i)
        {   
            return Convert.ToInt16(GetValueFromIndex(i), CultureInfo.CurrentCulture);            
        }

        /// <summary>
        /// Gets the 32-bit signed integer value of the specified field.
        /// </summary>
        /// <param name="i">The index of the field to find.</param>
        /// <returns>
        /// The 32-bit signed integer value of the specified field.
        /// </returns>
        public int GetInt32(int i)
        {
            return Convert.ToInt32(GetValueFromIndex(i), CultureInfo.CurrentCulture);            
        }

        /// <summary>
        /// Gets the 64-bit signed integer value of the specified field.
        /// </summary>
        /// <param name="i">The index of the field to find.</param>
        /// <returns>
        /// The 64-bit signed integer value of the specified field.
        /// </returns>
        public long GetInt64(int i)
        {          
            return Convert.ToInt64(GetValueFromIndex(i), CultureInfo.CurrentCulture);            
        }

        /// <summary>
        /// Gets the single-precision floating point number of the specified field.
        /// </summary>
        /// <param name="i">The index of the field to find.</param>
        /// <returns>
        /// The single-precision floating point number of the specified field.
        /// </returns>
        public float GetFloat(int i)
        {
            return Convert.ToSingle(GetValueFromIndex(i), CultureInfo.CurrentCulture);            
        }

        /// <summary>
        /// Gets the double-precision floating point number of the specified field.
        /// </summary>
        /// <param name="i">The index of the field to find.</param>
        /// <returns>
        /// The double-precision floating point number of the specified field.
        /// </returns>
        public double GetDouble(int i)
        {
            return Convert.ToDouble(GetValueFromIndex(i), CultureInfo.CurrentCulture);            
        }

        /// <summary>
        /// Gets the string value of the specified field.
        /// </summary>
        /// <param name="i">The index of the field to find.</param>
        /// <returns>
        /// The string value of the specified field.
        /// </returns>
        public string GetString(int i)
        {
            return Convert.ToString(GetValueFromIndex(i), CultureInfo.CurrentCulture);
        }

        /// <summary>
        /// Gets the fixed-position numeric value of the specified field.
        /// </summary>
        /// <param name="i">The index of the field to find.</param>
        /// <returns>
        /// The fixed-position numeric value of the specified field.
        /// </returns>
        public decimal GetDecimal(int i)
        {
            return Convert.ToDecimal(GetValueFromIndex(i), CultureInfo.CurrentCulture);            
        }

        /// <summary>
        /// Gets the date and time data value of the specified field.
        /// </summary>
        /// <param name="i">The index of the field to find.</param>
        /// <returns>
        /// The date and time data value of the specified field.
        /// </returns>
        public DateTime GetDateTime(int i)
        {
            return Convert.ToDateTime(GetValueFromIndex(i), CultureInfo.CurrentCulture);
        }

        public IDataReader GetData(int i)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Nothing to release per read; IsClosed reflects only whether the data has run out.
        /// </summary>
        public void Close()
        {
        }

        /// <summary>
        /// Returns a System.Data.DataTable that describes the column metadata of the System.Data.IDataReader.
        /// </summary>
        /// <returns>
        /// A System.Data.DataTable that describes the column metadata.
        /// </returns>
        /// <exception cref="T:System.InvalidOperationException">
        /// The reader is closed or there is no current result set. 
        /// </exception>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        public DataTable GetSchemaTable()
        {
            // Built once and reused until Dispose releases it.
            if (_tableSchema != null)
            {
                return _tableSchema;
            }

            // The invariant locale keeps the schema independent of the thread culture.
            _tableSchema = new DataTable { Locale = CultureInfo.InvariantCulture };

            foreach (var column in _restColumns.Select(x => new DataColumn(x.Name) { DataType = x.DataType }))
            {
                _tableSchema.Columns.Add(column);
            }

            return _tableSchema;
        }

        /// <summary>
        /// Advances the System.Data.IDataReader to the next result, when reading the results of batch Transact-SQL statements.
        /// </summary>
        /// <returns>
        /// true if there are more result sets; otherwise false.
        /// </returns>
        public bool NextResult()
        {
            // There is only ever one result set; paging across requests happens inside Read.
            return false;
        }

        /// <summary>
        /// Builds the URL for the next page from the base endpoint, never from a previous page URL,
        /// so only one cursor parameter is ever present. For example, "/items" with parameter
        /// "page" and cursor "2" gives "/items?page=2", and "/items?a=1" gives
        /// "/items?a=1&amp;page=2". When the cursor equals the finished value, the URL is returned
        /// unchanged.
        /// </summary>
        private string FormatEndpointWithCursor(string url)
        {
            // Is this the first page, or the cursor finished marker?
            if (!_hasStartedRead || _currentCursor == _cursorFinishedValue)
            {
                return url;
            }

            // If the value is a URL, then use it as is
            if (_isCursorValueUrl)
            {
                return _currentCursor;
            }

            // Currently, we only support one cursor
            if (!url.Contains("?")) url += "?";

            string formattedCursor = string.Format(CultureInfo.InvariantCulture, "{0}={1}", _cursorQueryStringParameter, _currentCursor);

            // If we need to append to the query string, then add the & separator
            if (!url.EndsWith("&", StringComparison.Ordinal) && url.Contains("="))
            {
                formattedCursor = "&" + formattedCursor;
            }

            return url + formattedCursor;
        }

        /// <summary>
        /// Fetches one page, replaces _results with its rows, then sets the cursor for the next
        /// page.
        /// </summary>
        private void ReadFromEndpoint()
        {

            var apiUrl = FormatEndpointWithCursor(_endpointUrl);
            var result = _connection.GetApiWebRequestString(_httpRequestMethod, apiUrl, _postData, _contentType, _headers);

            // Defaults to finished, so a reader with no cursor settings stops after this single
            // page.
            _currentCursor = _cursorFinishedValue;
            _results = _unpacker.UnpackData(_unpackerColumns, _rootPath, result);

            // The cursor is read only when a token path is set together with either a query
            // parameter or URL mode.
            if ((!string.IsNullOrEmpty(_cursorQueryStringParameter) && !string.IsNullOrEmpty(_cursorValueTokenPath)) || ((_isCursorValueUrl && !string.IsNullOrEmpty(_cursorValueTokenPath))))
            {
                // If the cursor token is absent from the reply, the value falls back to the
                // finished value, which ends paging.
                _currentCursor = _unpacker.GetSingleValue(result, _cursorValueTokenPath)?.ToString() ?? _cursorFinishedValue;

                // When the same cursor comes back as last time, it is not reused; the cursor is
                // set to the finished value instead, which ends paging.
                if (_lastCursor != _currentCursor)
                {
                    _lastCursor = _currentCursor;
                }
                else
                {
                    _currentCursor = _cursorFinishedValue;
                }
            }
        }

        /// <summary>
        /// The first call fetches the first page. After that, a new page is fetched only once the
        /// current page's rows are used up and the cursor is not finished.
        /// </summary>
        public bool Read()
        {
            if (!_hasStartedRead)
            {
                ReadFromEndpoint();
                _hasStartedRead = true;
            }

            // The same flag backs IsClosed, so IsClosed turns true only once Read has returned
            // false.
            _isEof = _currentIndex == _results.Count && _currentCursor == _cursorFinishedValue;

            if (_isEof)
            {
                return false;
            }

            // Pages with no rows are skipped until rows arrive or the cursor is finished, in
            // which case Read returns false.
            while (_currentIndex == _results.Count && _currentCursor != _cursorFinishedValue)
            {
                ReadFromEndpoint();
                _currentIndex = 0;
            }

            if (_currentIndex == _results.Count)
            {
                _isEof = true;
                return false;
            }

            _currentRecord = _results[_currentIndex];
            _currentIndex++;

            return true;
        }

        /// <summary>
        /// The reader holds no unmanaged state, so the finalizer only marks the object as disposed.
        /// </summary>
        ~RestDataReader()
        {
            Dispose(false);
        }

        /// <summary>
        /// Gets a value indicating the depth of nesting for the current row.
        /// </summary>
        /// <returns>
        /// The depth of nesting for the current row.
        /// </returns>
        public int Depth
        {
            get { return 0; }
        }

        /// <summary>
        /// Gets a value indicating whether the data reader is closed.
        /// </summary>
        /// <returns>
        /// true if the data reader is closed; otherwise, false.
        /// </returns>
        public bool IsClosed
        {
            get { return _isEof; }
        }

        /// <summary>
        /// Gets the number of rows changed, inserted, or deleted by execution of the Transact-SQL statement.
        /// </summary>
        /// <returns>
        /// The number of rows changed, inserted, or deleted; 0 if no rows were affected or the statement failed; and -1 for SELECT statements.
        /// </returns>
        public int RecordsAffected
        {
            get { return -1; }
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.   Dipose is here to meet the requirements for FxCop.
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            // Safe to call repeatedly; only the cached schema table is released.
            if (!_disposed)
            {
                if (disposing)
                {
                    if (_tableSchema != null)
                    {
                        _tableSchema.Dispose();
                    }
                }

                _disposed = true;
            }
        }
    }
}
