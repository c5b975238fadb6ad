using System;
using System.Collections.Generic;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace BatchRunner
{
    /// <summary>
    ///     Storage for the rows of a grid.
    /// </summary>
    internal interface RowStoreBase : IEnumerable<IGridRow>, IDisposable
    {
        /// <summary>
        ///     Number of rows in the store.
        /// </summary>
        int Count { get; }

        /// <summary>
        ///     Adds a row to the store.
        /// </summary>
        void Add(IGridRow row);

        /// <summary>
        ///     Removes all rows from the store.
        /// </summary>
        void Clear();

        /// <summary>
        ///     Sets the type handlers used to read and write the rows.
        /// </summary>
        void SetTypeHandlers(IList<ITypeHandler> handlers);

        /// <summary>
        ///     Sorts the rows with the given comparer.
        /// </summary>
        void Sort(IComparer<IGridRow> gridRowKeyComparer);
    }
}
