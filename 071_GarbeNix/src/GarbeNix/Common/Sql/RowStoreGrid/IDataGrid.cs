using System;
using System.Collections.Generic;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    ///     Interface for minimal grid implementations
    /// </summary>
    public interface IDataGrid : IEnumerable<IGridRow>
    {
        /// <summary>
        /// Count of columns in the grid
        /// </summary>
        int ColumnCount { get; }

        /// <summary>
        /// Count of rows in the grid
        /// </summary>
        int RowCount { get; }

        /// <summary>
        /// List of type handlers that specify column types and controls column access for reading and writing the grid
        /// </summary>
        IList<ITypeHandler> TypeHandlers { get; }
    }

    /// <summary>
    ///     Interface for grids
    /// </summary>
    public interface IGrid : IDataGrid, IEnumerable<IGridRow>, IDisposable
    {
        /// <summary>
        ///     Creates a new grid with the same metadata which can have new inserts
        /// </summary>
        /// <returns></returns>
        IGrid CreateCompatibleGrid(IList<IGridRow> validationFailureRows);

        ///<summary>
        /// Returns true if the grid is sorted by the given keys.
        ///</summary>
        ///<param name="gridSortKeys"></param>
        bool IsSorted(IEnumerable<GridSortKey> gridSortKeys);

        ///<summary>
        /// Returns true if the grid is sorted by the given keys.
        ///</summary>
        ///<param name="gridSortKeys"></param>
        ///<param name="forUniqueKeys"></param>
        bool IsSorted(IEnumerable<GridSortKey> gridSortKeys, bool forUniqueKeys);

        /// <summary>
        ///     Sort the grid in-place
        /// </summary>
        void Sort(IEnumerable<GridSortKey> gridSortKeys);
    }
}
