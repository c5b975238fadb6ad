/*
 * Declares a disposable, enumerable collection of grid rows that can be counted, cleared, appended
 * to, sorted by a comparer and given type handlers.
 */
using System;
using System.Collections.Generic;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    internal interface IGridRowStore : IEnumerable<IGridRow>, IDisposable
    {
        int Count { get; }

        void Clear();

        void SetTypeHandlers(IList<ITypeHandler> handlers);

        void Add(IGridRow row);

        void Sort(IComparer<IGridRow> gridRowKeyComparer);
    }
}
