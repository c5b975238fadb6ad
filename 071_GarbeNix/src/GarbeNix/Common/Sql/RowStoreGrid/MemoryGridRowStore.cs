using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    /// A grid row store that keeps the rows in memory.
    /// </summary>
    internal class MemoryGridRowStore : IGridRowStore
    {
        private List<IGridRow> _rows;

        public MemoryGridRowStore(int capacity)
        {
            _rows = new List<IGridRow>(Math.Max(capacity, 0));
        }

        public int Count
        {
            get { return _rows.Count; }
        }

        public void Add(IGridRow row)
        {
            _rows.Add(row);
        }

        public void Clear()
        {
            _rows.Clear();
        }

        public void SetTypeHandlers(IList<ITypeHandler> handlers)
        {
            // Rows stay as objects in memory, so the handlers are not needed to store them.
        }

        public void Sort(IComparer<IGridRow> gridRowKeyComparer)
        {
            // A stable sort keeps rows with equal keys in the order they were added.
            _rows = _rows.OrderBy(x => x, gridRowKeyComparer).ToList();
        }

        public IEnumerator<IGridRow> GetEnumerator()
        {
            return _rows.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public void Dispose()
        {
            _rows.Clear();
        }
    }
}
