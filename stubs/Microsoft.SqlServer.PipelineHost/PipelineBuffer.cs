// Stands in for PipelineBuffer, BlobColumn and BufferColumn of the SSIS assembly
// Microsoft.SqlServer.PipelineHost (namespace Microsoft.SqlServer.Dts.Pipeline): a cursor over rows held
// in memory, with typed getters and setters, null handling, blob data and row direction.
using System;
using System.Text;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace Microsoft.SqlServer.Dts.Pipeline
{
    public enum PipelineBufferMode { Normal = 0, Input = 1, Output = 2 }

    public class BufferColumn
    {
        public DataType DataType { get; set; }
        public int MaxLength { get; set; }
        public int Precision { get; set; }
        public int Scale { get; set; }
        public int CodePage { get; set; }
        public int LineageID { get; set; }
    }

    public class PipelineBuffer : IDisposable
    {
        private readonly IDTSBuffer100 _buffer;
        private int _current = -1;

        /// <summary>Wraps a row store handed out by the buffer manager; input buffers are read row by row, output buffers are filled.</summary>
        public PipelineBuffer(IDTSBuffer100 buffer, PipelineBufferMode mode)
        {
            _buffer = buffer;
            Mode = mode;
        }

        public PipelineBufferMode Mode { get; }
        public int ColumnCount => _buffer.ColumnCount;
        public int RowCount => _buffer.RowCount;
        public int CurrentRow { get => _current; set => _current = value; }
        public bool EndOfRowset => _buffer.EndOfRowset;
        public IDTSBuffer100 Buffer => _buffer;

        public bool NextRow()
        {
            if (_current + 1 >= _buffer.RowCount) { _current = _buffer.RowCount; return false; }
            _current++;
            return true;
        }

        public void AddRow() => _current = _buffer.AddRow();

        public void RemoveRow()
        {
            _buffer.RemoveRow(_current);
            _current--;
        }

        public void SetEndOfRowset() => _buffer.SetEndOfRowset();

        public void DirectRow(int outputID) => _buffer.DirectRow(_current, outputID);

        public void DirectErrorRow(int outputID, int errorCode, int errorColumn) => _buffer.DirectErrorRow(_current, outputID, errorCode, errorColumn);

        public void DirectErrorRow(int rowIndex, int outputID, int errorCode, int errorColumn) => _buffer.DirectErrorRow(rowIndex, outputID, errorCode, errorColumn);

        public void SetErrorInfo(int outputID, int errorCode, int errorColumn) => _buffer.DirectErrorRow(_current, outputID, errorCode, errorColumn);

        public BufferColumn GetColumnInfo(int columnIndex)
        {
            var c = _buffer.GetColumnInfo(columnIndex);
            return new BufferColumn { DataType = c.DataType, MaxLength = c.lMaxLength, Precision = c.lPrecision, Scale = c.lScale, CodePage = c.lCodePage, LineageID = c.lLineageID };
        }

        private object Raw(int columnIndex)
        {
            if (_current < 0 || _current >= _buffer.RowCount) throw new InvalidOperationException("There is no current row in the buffer.");
            return _buffer.GetValue(_current, columnIndex);
        }

        private object Value(int columnIndex) => Raw(columnIndex) ?? throw new ColumnIsNullException("The column " + columnIndex + " is null.");

        private void Put(int columnIndex, object value)
        {
            if (_current < 0 || _current >= _buffer.RowCount) throw new InvalidOperationException("There is no current row in the buffer.");
            _buffer.SetValue(_current, columnIndex, value);
        }

        private void PutString(int columnIndex, string value)
        {
            var info = _buffer.GetColumnInfo(columnIndex);
            if ((info.DataType == DataType.DT_STR || info.DataType == DataType.DT_WSTR) && info.lMaxLength > 0 && value != null && value.Length > info.lMaxLength)
                throw new DoesNotFitBufferException("The value is too large to fit in the column data area of the buffer.");
            Put(columnIndex, value);
        }

        public object this[int columnIndex]
        {
            get
            {
                var info = _buffer.GetColumnInfo(columnIndex);
                if (info.DataType == DataType.DT_TEXT || info.DataType == DataType.DT_NTEXT || info.DataType == DataType.DT_IMAGE) return new BlobColumn(this, columnIndex);
                var v = Raw(columnIndex);
                return v ?? (object)DBNull.Value;
            }
            set
            {
                if (value is string s) PutString(columnIndex, s);
                else Put(columnIndex, value is DBNull ? null : value);
            }
        }

        public bool IsNull(int columnIndex) => Raw(columnIndex) == null;
        public void SetNull(int columnIndex) => Put(columnIndex, null);

        /// <summary>Reads DT_STR and DT_WSTR values, and the whole text of a DT_TEXT (in its code page) or DT_NTEXT blob.</summary>
        public string GetString(int columnIndex)
        {
            var info = _buffer.GetColumnInfo(columnIndex);
            if (Value(columnIndex) is byte[] text && (info.DataType == DataType.DT_TEXT || info.DataType == DataType.DT_NTEXT))
                return (info.DataType == DataType.DT_NTEXT ? Encoding.Unicode : Encoding.GetEncoding(info.lCodePage)).GetString(text);
            return Convert.ToString(Value(columnIndex));
        }
        public bool GetBoolean(int columnIndex) => Convert.ToBoolean(Value(columnIndex));
        public byte GetByte(int columnIndex) => Convert.ToByte(Value(columnIndex));
        public sbyte GetSByte(int columnIndex) => Convert.ToSByte(Value(columnIndex));
        public short GetInt16(int columnIndex) => Convert.ToInt16(Value(columnIndex));
        public ushort GetUInt16(int columnIndex) => Convert.ToUInt16(Value(columnIndex));
        public int GetInt32(int columnIndex) => Convert.ToInt32(Value(columnIndex));
        public uint GetUInt32(int columnIndex) => Convert.ToUInt32(Value(columnIndex));
        public long GetInt64(int columnIndex) => Convert.ToInt64(Value(columnIndex));
        public ulong GetUInt64(int columnIndex) => Convert.ToUInt64(Value(columnIndex));
        public float GetSingle(int columnIndex) => Convert.ToSingle(Value(columnIndex));
        public double GetDouble(int columnIndex) => Convert.ToDouble(Value(columnIndex));
        public decimal GetDecimal(int columnIndex) => Convert.ToDecimal(Value(columnIndex));
        public DateTime GetDateTime(int columnIndex) => Convert.ToDateTime(Value(columnIndex));
        public DateTime GetDate(int columnIndex) => Convert.ToDateTime(Value(columnIndex)).Date;
        public TimeSpan GetTime(int columnIndex) { var v = Value(columnIndex); return v is TimeSpan t ? t : Convert.ToDateTime(v).TimeOfDay; }
        public DateTimeOffset GetDateTimeOffset(int columnIndex) { var v = Value(columnIndex); return v is DateTimeOffset d ? d : new DateTimeOffset(Convert.ToDateTime(v)); }
        public Guid GetGuid(int columnIndex) { var v = Value(columnIndex); return v is Guid g ? g : new Guid(v.ToString()); }
        public byte[] GetBytes(int columnIndex) => (byte[])Value(columnIndex);

        public void SetString(int columnIndex, string value) => PutString(columnIndex, value);
        public void SetBoolean(int columnIndex, bool value) => Put(columnIndex, value);
        public void SetByte(int columnIndex, byte value) => Put(columnIndex, value);
        public void SetSByte(int columnIndex, sbyte value) => Put(columnIndex, value);
        public void SetInt16(int columnIndex, short value) => Put(columnIndex, value);
        public void SetUInt16(int columnIndex, ushort value) => Put(columnIndex, value);
        public void SetInt32(int columnIndex, int value) => Put(columnIndex, value);
        public void SetUInt32(int columnIndex, uint value) => Put(columnIndex, value);
        public void SetInt64(int columnIndex, long value) => Put(columnIndex, value);
        public void SetUInt64(int columnIndex, ulong value) => Put(columnIndex, value);
        public void SetSingle(int columnIndex, float value) => Put(columnIndex, value);
        public void SetDouble(int columnIndex, double value) => Put(columnIndex, value);
        public void SetDecimal(int columnIndex, decimal value) => Put(columnIndex, value);
        public void SetDateTime(int columnIndex, DateTime value) => Put(columnIndex, value);
        public void SetDate(int columnIndex, DateTime value) => Put(columnIndex, value.Date);
        public void SetTime(int columnIndex, TimeSpan value) => Put(columnIndex, value);
        public void SetDateTimeOffset(int columnIndex, DateTimeOffset value) => Put(columnIndex, value);
        public void SetGuid(int columnIndex, Guid value) => Put(columnIndex, value);

        public void SetBytes(int columnIndex, byte[] bytesValue)
        {
            var info = _buffer.GetColumnInfo(columnIndex);
            if (info.DataType == DataType.DT_BYTES && info.lMaxLength > 0 && bytesValue != null && bytesValue.Length > info.lMaxLength)
                throw new DoesNotFitBufferException("The value is too large to fit in the column data area of the buffer.");
            Put(columnIndex, bytesValue);
        }

        private byte[] Blob(int columnIndex)
        {
            var v = Raw(columnIndex);
            return v == null ? null : v as byte[] ?? Encoding.Unicode.GetBytes(v.ToString());
        }

        public uint GetBlobLength(int columnIndex) => (uint)(Blob(columnIndex)?.Length ?? 0);

        public byte[] GetBlobData(int columnIndex, int offset, int count)
        {
            var data = Blob(columnIndex) ?? new byte[0];
            int n = Math.Max(0, Math.Min(count, data.Length - offset));
            var result = new byte[n];
            Array.Copy(data, offset, result, 0, n);
            return result;
        }

        public void AddBlobData(int columnIndex, byte[] data) => AddBlobData(columnIndex, data, data?.Length ?? 0);

        public void AddBlobData(int columnIndex, byte[] data, int count)
        {
            var existing = Blob(columnIndex) ?? new byte[0];
            var combined = new byte[existing.Length + count];
            Array.Copy(existing, combined, existing.Length);
            if (count > 0) Array.Copy(data, 0, combined, existing.Length, count);
            Put(columnIndex, combined);
        }

        public void ResetBlobData(int columnIndex) => Put(columnIndex, new byte[0]);

        public void Dispose() { }
    }

    /// <summary>A blob (DT_TEXT, DT_NTEXT, DT_IMAGE) column of the current row.</summary>
    public class BlobColumn
    {
        private readonly PipelineBuffer _buffer;
        private readonly int _column;
        internal BlobColumn(PipelineBuffer buffer, int column) { _buffer = buffer; _column = column; }
        public uint Length => _buffer.GetBlobLength(_column);
        public bool IsNull => _buffer.IsNull(_column);
        public BufferColumn ColumnInfo => _buffer.GetColumnInfo(_column);
        public byte[] GetBlobData(int offset, int count) => _buffer.GetBlobData(_column, offset, count);
        public void AddBlobData(byte[] data) => _buffer.AddBlobData(_column, data);
        public void AddBlobData(byte[] data, int count) => _buffer.AddBlobData(_column, data, count);
        public void ResetBlobData() => _buffer.ResetBlobData(_column);
        public void SetNull() => _buffer.SetNull(_column);
    }

    public class DoesNotFitBufferException : Exception
    {
        public DoesNotFitBufferException() { }
        public DoesNotFitBufferException(string message) : base(message) { }
    }

    public class ColumnIsNullException : Exception
    {
        public ColumnIsNullException() { }
        public ColumnIsNullException(string message) : base(message) { }
    }
}
