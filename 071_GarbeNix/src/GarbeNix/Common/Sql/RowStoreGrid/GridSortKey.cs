using System;
using System.IO;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    /// One key of a grid sort: the column index, the direction and, optionally, the column name.
    /// Keys are equal when their index and direction are equal, so a grid can tell that it is
    /// already sorted by the keys it is given.
    /// </summary>
    [Serializable]
    public sealed class GridSortKey : IEquatable<GridSortKey>
    {
        private const int SerializationVersion = 1;

        public GridSortKey(int columnIndex, bool isDescending)
            : this(columnIndex, isDescending, null)
        {
        }

        public GridSortKey(int columnIndex, bool isDescending, string columnName)
        {
            ColumnIndex = columnIndex;
            IsDescending = isDescending;
            ColumnName = columnName;
        }

        public int ColumnIndex { get; private set; }

        public string ColumnName { get; private set; }

        public bool IsDescending { get; private set; }

        public static GridSortKey Deserialize(BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            var version = reader.ReadInt32();
            if (version <= 0)
            {
                throw new InvalidDataException("Could not deserialize GridSortKey instance with serialization version of " + version);
            }

            var columnIndex = reader.ReadInt32();
            var isDescending = reader.ReadBoolean();
            var columnName = reader.ReadBoolean() ? reader.ReadString() : null;
            return new GridSortKey(columnIndex, isDescending, columnName);
        }

        public void Serialize(BinaryWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            writer.Write(SerializationVersion);
            writer.Write(ColumnIndex);
            writer.Write(IsDescending);
            writer.Write(ColumnName != null);
            if (ColumnName != null)
            {
                writer.Write(ColumnName);
            }
        }

        public bool Equals(GridSortKey other)
        {
            return other != null && other.ColumnIndex == ColumnIndex && other.IsDescending == IsDescending;
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as GridSortKey);
        }

        public override int GetHashCode()
        {
            return (ColumnIndex * 2) + (IsDescending ? 1 : 0);
        }
    }
}
