using System;
using System.Collections.Generic;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    /// Compares two rows key by key: the first key that differs decides the order.
    /// </summary>
    internal sealed class GridRowKeyComparer : IComparer<IGridRow>
    {
        private readonly IList<Func<IGridRow, IGridRow, int>> _comparers;

        public GridRowKeyComparer(IList<Func<IGridRow, IGridRow, int>> comparers)
        {
            if (comparers == null)
            {
                throw new ArgumentNullException("comparers");
            }

            _comparers = comparers;
        }

        public int Compare(IGridRow x, IGridRow y)
        {
            foreach (var comparer in _comparers)
            {
                var result = comparer(x, y);
                if (result != 0)
                {
                    return result;
                }
            }

            return 0;
        }
    }
}
