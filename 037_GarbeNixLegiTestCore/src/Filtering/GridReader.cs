using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.Core.Filtering
{
    /// <summary>
    /// A forward-only <see cref="IDataReader"/> over the rows of a grid, with the grid's column names and types.
    /// </summary>
    internal sealed class GridReader : IDataReader
    {
        private readonly IGrid _grid;
        private readonly IList<ITypeHandler> _handlers;
        private IEnumerator<IGridRow> _rows;
        private IGridRow _current;

        public GridReader(IGrid grid)
        {
            if (grid == null) throw new ArgumentNullException(nameof(grid));
            _grid = grid;
            _handlers = grid.TypeHandlers;
            _rows = grid.GetEnumerator();
        }

        public int FieldCount => _grid.ColumnCount;

        public object this[int i] => GetValue(i);

        public object this[string name] => GetValue(GetOrdinal(name));

        public int Depth => 0;

        public bool IsClosed => _rows == null;

        public int RecordsAffected => -1;

        public bool Read()
        {
            if (_rows == null || !_rows.MoveNext())
            {
                _current = null;
                return false;
            }
            _current = _rows.Current;
            return true;
        }

        public bool NextResult() => false;

        public void Close()
        {
            _rows?.Dispose();
            _rows = null;
        }

        public void Dispose() => Close();

        public string GetName(int i) => _handlers[i].ColumnName;

        public string GetDataTypeName(int i) => _handlers[i].DataTypeName;

        public Type GetFieldType(int i) => (_handlers[i] as TypeComparer)?.ColumnType ?? typeof(object);

        public int GetOrdinal(string name)
        {
            for (var i = 0; i < _handlers.Count; i++)
            {
                if (string.Equals(_handlers[i].ColumnName, name, StringComparison.OrdinalIgnoreCase)) return i;
            }
            throw new IndexOutOfRangeException(name);
        }

        public object GetValue(int i)
        {
            if (_current == null) throw new InvalidOperationException("No current row.");
            return _current[i] ?? DBNull.Value;
        }

        public int GetValues(object[] values)
        {
            var count = Math.Min(values.Length, FieldCount);
            for (var i = 0; i < count; i++) values[i] = GetValue(i);
            return count;
        }

        public bool IsDBNull(int i) => GetValue(i) == DBNull.Value;

        public DataTable GetSchemaTable()
        {
            var table = new DataTable("SchemaTable");
            table.Columns.Add("ColumnName", typeof(string));
            table.Columns.Add("ColumnOrdinal", typeof(int));
            table.Columns.Add("DataType", typeof(Type));
            table.Columns.Add("DataTypeName", typeof(string));
            for (var i = 0; i < FieldCount; i++) table.Rows.Add(GetName(i), i, GetFieldType(i), GetDataTypeName(i));
            return table;
        }

        public bool GetBoolean(int i) => (bool)GetValue(i);
        public byte GetByte(int i) => (byte)GetValue(i);
        public char GetChar(int i) => (char)GetValue(i);
        public DateTime GetDateTime(int i) => (DateTime)GetValue(i);
        public decimal GetDecimal(int i) => (decimal)GetValue(i);
        public double GetDouble(int i) => (double)GetValue(i);
        public float GetFloat(int i) => (float)GetValue(i);
        public Guid GetGuid(int i) => (Guid)GetValue(i);
        public short GetInt16(int i) => (short)GetValue(i);
        public int GetInt32(int i) => (int)GetValue(i);
        public long GetInt64(int i) => (long)GetValue(i);
        public string GetString(int i) => (string)GetValue(i);
        public IDataReader GetData(int i) => throw new NotSupportedException();

        public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
        {
            var bytes = (byte[])GetValue(i);
            if (buffer == null) return bytes.Length;
            var count = (int)Math.Min(length, bytes.Length - fieldOffset);
            Array.Copy(bytes, fieldOffset, buffer, bufferoffset, count);
            return count;
        }

        public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
        {
            var chars = GetString(i).ToCharArray();
            if (buffer == null) return chars.Length;
            var count = (int)Math.Min(length, chars.Length - fieldoffset);
            Array.Copy(chars, fieldoffset, buffer, bufferoffset, count);
            return count;
        }
    }
}
