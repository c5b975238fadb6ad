using System;
using System.Globalization;
using System.IO;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    /// Reads, writes and compares values of one column type through the delegates that
    /// <see cref="TypeHandlerFactory"/> holds for that type. A missing delegate leaves that
    /// capability off. Each written value is preceded by a flag telling whether it is null.
    /// </summary>
    [Serializable]
    public class TypeComparer : ITypeComparer
    {
        private readonly Func<object, object, int> _keyComparer;
        private readonly Func<BinaryReader, object> _reader;
        private readonly Action<object, BinaryWriter> _writer;

        public TypeComparer(Type columnType, Func<object, object, int> keyComparer, Action<object, BinaryWriter> writer, Func<BinaryReader, object> reader)
        {
            ColumnType = columnType;
            _keyComparer = keyComparer;
            _writer = writer;
            _reader = reader;
        }

        public bool CanCompareKeys
        {
            get { return _keyComparer != null; }
        }

        public bool CanSerialize
        {
            get { return _writer != null && _reader != null; }
        }

        public Type ColumnType { get; private set; }

        public int CompareKeys(object left, object right)
        {
            if (_keyComparer == null)
            {
                throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture, "Cannot compare values of the type {0}.", TypeName));
            }

            return _keyComparer(left, right);
        }

        public object Read(BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            if (_reader == null)
            {
                throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture, "Cannot read values of the type {0}.", TypeName));
            }

            return reader.ReadBoolean() ? _reader(reader) : DBNull.Value;
        }

        public void Write(object value, BinaryWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            if (_writer == null)
            {
                throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture, "Cannot write values of the type {0}.", TypeName));
            }

            var hasValue = value != null && value != DBNull.Value;
            writer.Write(hasValue);
            if (hasValue)
            {
                _writer(value, writer);
            }
        }

        private string TypeName
        {
            get { return ColumnType == null ? "(none)" : ColumnType.Name; }
        }
    }
}
