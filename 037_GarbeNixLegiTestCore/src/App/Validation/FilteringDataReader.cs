/*
 * Wraps another IDataReader and hides every row that the filter function rejects, while passing
 * all other calls straight through. Read advances the inner reader until the filter returns true.
 * The filter receives this reader as its IRowDataProvider, so it sees the current inner row
 * through GetValue(string). A name-to-ordinal map that ignores case is built from the inner
 * reader's columns at construction. It is rebuilt whenever NextResult moves to another result set.
 * Disposing this reader disposes the inner one.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using GarbeNix.LegiTest.Core.Filtering;

namespace App.Validation
{
    internal class FilteringDataReader : IDataReader, IRowDataProvider
    {
        #region Fields

        private readonly IDataReader _innerReader;
        private readonly Func<IRowDataProvider, bool> _filterFunction;

        /// <summary>
        /// Maps each column name in the current result set to its ordinal. If two column names
        /// match when case is ignored, the later ordinal wins because SetFieldIndexes overwrites
        /// the entry.
        /// </summary>
        private readonly Dictionary<string, int> _fieldIndexes =
            new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);

        #endregion

        #region Constructors

        internal FilteringDataReader(IDataReader innerReader, Func<IRowDataProvider, bool> filterFunction)
        {
            if (innerReader == null)
                throw new ArgumentNullException(nameof(innerReader));

            if (filterFunction == null)
                throw new ArgumentNullException(nameof(filterFunction));

            _innerReader = innerReader;
            _filterFunction = filterFunction;

            // Built before any Read, so the filter can look up columns by name from the first row
            // onward.
            SetFieldIndexes();
        }

        #endregion

        private bool _disposed;

        #region Private Methods

        private void SetFieldIndexes()
        {
            // Cleared first so that names from a previous result set do not linger after
            // NextResult.
            _fieldIndexes.Clear();

            for (int i = 0; i < _innerReader.FieldCount; i++)
                _fieldIndexes[_innerReader.GetName(i)] = i;
        }

        /// <summary>
        /// Runs only if Dispose was never called. It passes false, so the inner reader is not
        /// touched from the finalizer.
        /// </summary>
        ~FilteringDataReader()
        {
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The _disposed flag makes repeated calls do nothing, so the inner reader is disposed at
        /// most once.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing)
                    _innerReader.Dispose();

                _disposed = true;
            }
        }

        #endregion

        #region IDataRecord Implementation

        public string GetName(int i)
        {
            return _innerReader.GetName(i);
        }

        public string GetDataTypeName(int i)
        {
            return _innerReader.GetDataTypeName(i);
        }

        public Type GetFieldType(int i)
        {
            return _innerReader.GetFieldType(i);
        }

        public object GetValue(int i)
        {
            return _innerReader.GetValue(i);
        }

        /// <summary>
        /// The filter reaches columns through this member. It resolves the name with the map built
        /// by SetFieldIndexes, not with the inner reader's GetOrdinal. An unknown name throws
        /// ArgumentOutOfRangeException. Example: for columns Id and Name, GetValue("name") finds
        /// ordinal 1 and returns inner column 1.
        /// </summary>
        public object GetValue(string name)
        {
            int fieldIndex;
            
            if (_fieldIndexes.TryGetValue(name, out fieldIndex))
                return _innerReader.GetValue(fieldIndex);

            throw new ArgumentOutOfRangeException(nameof(name),
                string.Format(CultureInfo.CurrentCulture, @"Could not find a field with the name '{0}'",
                name));
        }

        public int GetValues(object[] values)
        {
            return _innerReader.GetValues(values);
        }

        /// <summary>
        /// Unlike GetValue(string), this passes the name lookup to the inner reader, so that
        /// reader's case rules and errors apply.
        /// </summary>
        public int GetOrdinal(string name)
        {
            return _innerReader.GetOrdinal(name);
        }

        public bool GetBoolean(int i)
        {
            return _innerReader.GetBoolean(i);
        }

        public byte GetByte(int i)
        {
            return _innerReader.GetByte(i);
        }

        public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
        {
            return _innerReader.GetBytes(i, fieldOffset, buffer, bufferoffset, length);
        }

        public char GetChar(int i)
        {
            return _innerReader.GetChar(i);
        }

        public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
        {
            return _innerReader.GetChars(i, fieldoffset, buffer, bufferoffset, length);
        }

        public Guid GetGuid(int i)
        {
            return _innerReader.GetGuid(i);
        }

        public short GetInt16(int i)
        {
            return _innerReader.GetInt16(i);
        }

        public int GetInt32(int i)
        {
            return _innerReader.GetInt32(i);
        }

        public long GetInt64(int i)
        {
            return _innerReader.GetInt64(i);
        }

        public float GetFloat(int i)
        {
            return _innerReader.GetFloat(i);
        }

        public double GetDouble(int i)
        {
            return _innerReader.GetDouble(i);
        }

        public string GetString(int i)
        {
            return _innerReader.GetString(i);
        }

        public decimal GetDecimal(int i)
        {
            return _innerReader.GetDecimal(i);
        }

        public DateTime GetDateTime(int i)
        {
            return _innerReader.GetDateTime(i);
        }

        public IDataReader GetData(int i)
        {
            return _innerReader.GetData(i);
        }

        public bool IsDBNull(int i)
        {
            return _innerReader.IsDBNull(i);
        }

        public int FieldCount => _innerReader.FieldCount;

        /// <summary>
        /// Both indexers are explicit interface members that go straight to the inner reader and
        /// bypass the name map.
        /// </summary>
        object IDataRecord.this[int i] => _innerReader[i];

        object IDataRecord.this[string name] => _innerReader[name];

        #endregion

        public void Close()
        {
            _innerReader.Close();
        }

        public DataTable GetSchemaTable()
        {
            return _innerReader.GetSchemaTable();
        }

        /// <summary>
        /// The name map is rebuilt only when another result set exists. When NextResult returns
        /// false, the old map stays.
        /// </summary>
        public bool NextResult()
        {
            var hasNext = _innerReader.NextResult();
            if (hasNext)
                SetFieldIndexes();

            return hasNext;
        }

        /// <summary>
        /// Rejected rows are consumed from the inner reader and never surface. Example: for inner
        /// rows 1, 2 and 3 with a filter that accepts only row 2, the first Read skips row 1 and
        /// stops at row 2. The second Read skips row 3 and returns false.
        /// </summary>
        public bool Read()
        {
            while (_innerReader.Read())
            {
                if (_filterFunction(this))
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Depth, IsClosed and RecordsAffected come straight from the inner reader and do not
        /// account for rows the filter skipped.
        /// </summary>
        public int Depth => _innerReader.Depth;

        public bool IsClosed => _innerReader.IsClosed;

        public int RecordsAffected => _innerReader.RecordsAffected;
    }
}
