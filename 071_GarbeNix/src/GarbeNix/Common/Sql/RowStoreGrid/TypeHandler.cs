using System;
using System.IO;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    /// The type comparer of one grid column: it reads, writes and compares the value at
    /// <see cref="ColumnIndex"/> of a row.
    /// </summary>
    [Serializable]
    public class TypeHandler : TypeComparer, ITypeHandler
    {
        public TypeHandler(Type columnType, int columnIndex, string columnName, string dataTypeName,
                           Action<object, BinaryWriter> writer, Func<BinaryReader, object> reader, Func<object, object, int> keyComparer)
            : base(columnType, keyComparer, writer, reader)
        {
            ColumnIndex = columnIndex;
            ColumnName = columnName;
            DataTypeName = dataTypeName;
        }

        public int ColumnIndex { get; private set; }

        public string ColumnName { get; private set; }

        public string DataTypeName { get; private set; }

        public int CompareKeys(IGridRow left, IGridRow right)
        {
            return CompareKeys(left[ColumnIndex], right[ColumnIndex]);
        }

        public void Read(IGridRow row, BinaryReader reader)
        {
            row[ColumnIndex] = Read(reader);
        }

        public void Write(IGridRow row, BinaryWriter writer)
        {
            Write(row[ColumnIndex], writer);
        }
    }
}
