using System;
using System.Collections.Generic;
using System.Data;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    /// A forward-only <see cref="IDataReader"/> over the rows of a grid, with the grid's column names and types.
    /// It only wraps the grid and holds no resources of its own.
    /// </summary>
    public sealed class GridReader : IDataReader
    {
        private readonly IGrid _grid;
        private readonly IList<ITypeHandler> _handlers;
        private IEnumerator<IGridRow> _rows;
        private IGridRow _current;

        public GridReader(IGrid grid)
        {
            if (grid == null)
            {
                throw new ArgumentNullException("grid");
            }

            _grid = grid;
            _handlers = grid.TypeHandlers;
            _rows = grid.GetEnumerator();
        }

        public int FieldCount
        {
            get { return _grid.ColumnCount; }
        }

        public object this[int i]
        {
            get { return GetValue(i); }
        }

        public object this[string name]
        {
            get { return GetValue(GetOrdinal(name)); }
        }

        public int Depth
        {
            get { return 0; }
        }

        public bool IsClosed
        {
            get { return _rows == null; }
        }

        public int RecordsAffected
        {
            get { return -1; }
        }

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

        public bool NextResult()
        {
            return false;
        }

        public void Close()
        {
            if (_rows != null)
            {
                _rows.Dispose();
                _rows = null;
            }
        }

        public void Dispose()
        {
            Close();
        }

        public string GetName(int i)
        {
            return _handlers[i].ColumnName;
        }

        public string GetDataTypeName(int i)
        {
            return _handlers[i].DataTypeName;
        }

        public Type GetFieldType(int i)
        {
            return _handlers[i].ColumnType ?? typeof(object);
        }

        public int GetOrdinal(string name)
        {
            for (var i = 0; i < _handlers.Count; i++)
            {
                if (string.Equals(_handlers[i].ColumnName, name, StringComparison.OrdinalIgnoreCase))
                {
                    return i;
                }
            }

            throw new IndexOutOfRangeException(name);
        }

        public object GetValue(int i)
        {
            if (_current == null)
            {
                throw new InvalidOperationException("No current row.");
            }

            return _current[i] ?? DBNull.Value;
        }

        public int GetValues(object[] values)
        {
            var count = Math.Min(values.Length, FieldCount);
            for (var i = 0; i < count; i++)
            {
                values[i] = GetValue(i);
            }

            return count;
        }

        public bool IsDBNull(int i)
        {
            return GetValue(i) == DBNull.Value;
        }

        public DataTable GetSchemaTable()
        {
            var table = new DataTable("SchemaTable");
            table.Columns.Add("ColumnName", typeof(string));
            table.Columns.Add("ColumnOrdinal", typeof(int));
            table.Columns.Add("DataType", typeof(Type));
            table.Columns.Add("DataTypeName", typeof(string));
            for (var i = 0; i < FieldCount; i++)
            {
                table.Rows.Add(GetName(i), i, GetFieldType(i), GetDataTypeName(i));
            }

            return table;
        }

        public bool GetBoolean(int i) { return (bool)GetValue(i); }
        public byte GetByte(int i) { return (byte)GetValue(i); }
        public char GetChar(int i) { return (char)GetValue(i); }
        public DateTime GetDateTime(int i) { return (DateTime)GetValue(i); }
        public decimal GetDecimal(int i) { return (decimal)GetValue(i); }
        public double GetDouble(int i) { return (double)GetValue(i); }
        public float GetFloat(int i) { return (float)GetValue(i); }
        public Guid GetGuid(int i) { return (Guid)GetValue(i); }
        public short GetInt16(int i) { return (short)GetValue(i); }
        public int GetInt32(int i) { return (int)GetValue(i); }
        public long GetInt64(int i) { return (long)GetValue(i); }
        public string GetString(int i) { return (string)GetValue(i); }

        public IDataReader GetData(int i)
        {
            throw new NotSupportedException();
        }

        public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
        {
            var bytes = (byte[])GetValue(i);
            if (buffer == null)
            {
                return bytes.Length;
            }

            var count = (int)Math.Min(length, bytes.Length - fieldOffset);
            Array.Copy(bytes, fieldOffset, buffer, bufferoffset, count);
            return count;
        }

        public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
        {
            var chars = GetString(i).ToCharArray();
            if (buffer == null)
            {
                return chars.Length;
            }

            var count = (int)Math.Min(length, chars.Length - fieldoffset);
            Array.Copy(chars, fieldoffset, buffer, bufferoffset, count);
            return count;
        }
    }
}
