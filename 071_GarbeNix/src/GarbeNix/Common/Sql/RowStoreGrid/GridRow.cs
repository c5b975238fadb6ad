using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    /// A row of a grid: one value per column, written and read through the columns' type handlers.
    /// </summary>
    [Serializable]
    public class GridRow : IGridRow
    {
        private readonly object[] _values;

        public GridRow(int columnCount)
        {
            _values = new object[columnCount];
        }

        /// <summary>
        /// Reads the current record of <paramref name="record"/> with one function per column.
        /// </summary>
        public GridRow(IDataRecord record, IList<Func<IDataRecord, object>> columnFunctions)
            : this(columnFunctions.Count)
        {
            for (var i = 0; i < columnFunctions.Count; i++)
            {
                _values[i] = columnFunctions[i](record);
            }
        }

        public object this[int index]
        {
            get { return _values[index]; }
            set { _values[index] = value; }
        }

        public static GridRow Deserialize(BinaryReader reader, IList<ITypeHandler> typeHandlers)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            if (typeHandlers == null)
            {
                throw new ArgumentNullException("typeHandlers");
            }

            var row = new GridRow(typeHandlers.Count);
            foreach (var handler in typeHandlers)
            {
                handler.Read(row, reader);
            }

            return row;
        }

        public void Serialize(BinaryWriter writer, IEnumerable<ITypeHandler> typeHandlers)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            if (typeHandlers == null)
            {
                throw new ArgumentNullException("typeHandlers");
            }

            foreach (var handler in typeHandlers)
            {
                handler.Write(this, writer);
            }
        }

        public IEnumerator<object> GetEnumerator()
        {
            return ((IEnumerable<object>)_values).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
