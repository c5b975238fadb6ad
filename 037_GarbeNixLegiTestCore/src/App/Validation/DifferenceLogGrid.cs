using System;
using System.Collections.Generic;
using System.Linq;

using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace App.Validation
{
    /// <summary>
    /// Reconstitutes the difference log as a grid generator so it can be loaded by the GridDataLoading mechanism;
    /// it can generate grids from either the left or right side of the difference log.
    /// </summary>
    internal class DifferenceLogGrid : IGrid
    {
        /// <summary>
        /// Row positions whose side was missing in the difference log; those rows exist in the grid
        /// but hold no values.
        /// </summary>
        private readonly HashSet<int> _emptyRowIndexes;

        private readonly IList<ITypeHandler> _typeHandlers;

        private bool _disposed;

        private readonly List<GridRow> _rows = new List<GridRow>();

        /// <summary>
        /// Maps this grid's column index to the column index in the difference log's side, e.g. if
        /// keys are source columns 2 and 0, grid column 0 maps to 2 and grid column 1 maps to 0.
        /// </summary>
        private readonly Dictionary<int, int> _columnMappings = new Dictionary<int, int>();

        /// <summary>
        /// Initializes a new instance of the <see cref="DifferenceLogGrid"/> class.
        /// </summary>
        /// <param name="manifest">The manifest.</param>
        /// <param name="differenceLog">The difference log.</param>
        /// <param name="source">Indicates if you want the left side of the difference log is this grid's data, or the right</param>
        public DifferenceLogGrid(ComparisonManifest manifest, DifferenceLog differenceLog, AssociatedSource source)
        {
            if (manifest == null)
            {
                throw new ArgumentNullException("manifest");
            }

            if (differenceLog == null)
            {
                throw new ArgumentNullException("differenceLog");
            }

            // Each row can come from only one side, so Both cannot be represented.
            if (source == AssociatedSource.Both)
            {
                throw new ArgumentException(
                    "DifferenceLogGrid can only be constructed from the left or right side of a grid", "source");
            }

            _typeHandlers = new List<ITypeHandler>();
            _emptyRowIndexes = new HashSet<int>();

            // Expected reads the left side of each pair and any other value reads the right side;
            // type handlers must be set up before the rows, because row building uses the handler
            // count and the column mappings.
            if (source == AssociatedSource.Expected)
            {
                InitializeTypeHandlers(manifest, differenceLog.LeftTypeHandlers, x => x.LeftColumnIndex);
                InitializeRows(differenceLog, x => x.LeftRow);
            }
            else
            {
                InitializeTypeHandlers(manifest, differenceLog.RightTypeHandlers, x => x.RightColumnIndex);
                InitializeRows(differenceLog, x => x.RightRow);
            }
        }

        /// <summary>
        /// Initializes the type handlers for the difference log grid.
        /// </summary>
        /// <param name="manifest">The manifest.</param>
        /// <param name="sourceTypeHandlers">The source type handlers.</param>
        /// <param name="indexRetriever">The index retriever.</param>
        private void InitializeTypeHandlers(ComparisonManifest manifest, IList<ITypeHandler> sourceTypeHandlers, Func<IPairedColumnEntry, int> indexRetriever)
        {
            // with respect to the underlying difference logger, they always take key columns into account
            foreach (var keyColumnMapping in manifest.KeyColumnMappings)
            {
                // Key columns come first, so they take the lowest grid column indexes.
                this.AddTargetTypeHandler(sourceTypeHandlers, indexRetriever(keyColumnMapping));
            }

            // but if the comparison columns need them as well, add those too
            foreach (var comparisonColumnMapping in manifest.ComparisonColumnMappings)
            {
                // A column used both as key and comparison column would be added twice here, and
                // Dictionary.Add does not reject repeated values.
                this.AddTargetTypeHandler(sourceTypeHandlers, indexRetriever(comparisonColumnMapping));
            }

            // finally, account for any column mappings not already taken into account
            for (var i = 0; i < sourceTypeHandlers.Count; i++)
            {
                // Remaining source columns are appended in source order, so every source column
                // appears at least once. ContainsValue scans the whole map, so this is quadratic
                // in column count.
                if (!_columnMappings.ContainsValue(i))
                {
                    this.AddTargetTypeHandler(sourceTypeHandlers, i);
                }
            }
        }

        /// <summary>
        /// Adds the target type handler to the column/type mappings.
        /// </summary>
        /// <param name="sourceTypeHandlers">The source type handlers.</param>
        /// <param name="index">The index.</param>
        private void AddTargetTypeHandler(IList<ITypeHandler> sourceTypeHandlers, int index)
        {
            // cached lookup
            var sourceTypeHandler = sourceTypeHandlers[index];
            
            // map the gridcolumn index to the original index
            _columnMappings.Add(_typeHandlers.Count, index);
            // The new handler is given its position in this grid, not the source index, so the
            // handler's ordinal matches the grid column.
            _typeHandlers.Add(TypeHandlerFactory.Create(sourceTypeHandler.ColumnType, _typeHandlers.Count, sourceTypeHandler.ColumnName, sourceTypeHandler.DataTypeName));
        }

        /// <summary>
        /// Initializes the rows for the difference log grid.
        /// </summary>
        /// <param name="differenceLog">The difference log.</param>
        /// <param name="gridRowRetriever">The grid row retriever.</param>
        private void InitializeRows(DifferenceLog differenceLog, Func<GridRowPair, IGridRow> gridRowRetriever)
        {
            foreach (var pair in differenceLog)
            {
                // find the row from the associated side
                var row = gridRowRetriever(pair);
                // Every pair yields one row, so RowCount equals the number of pairs and row
                // indexes line up with the log's order.
                var gridRow = new GridRow(this._typeHandlers.Count);

                if (row != null)
                {                    
                    for (var i = 0; i < this._typeHandlers.Count; i++)
                    {
                        // Reorders values according to the column mappings built above.
                        gridRow[i] = row[_columnMappings[i]];
                    }
                }
                else
                {
                    // keep track of rows which are null from the 'from' side
                    // so the comparison grid loader can be given them to ignore
                    _emptyRowIndexes.Add(_rows.Count);
                }

                // Added even when empty, so index positions stay aligned with the other side's
                // grid.
                _rows.Add(gridRow);
            }
        }

        #region IGrid Members
        #region IDataGrid Members
        /// <summary>
        /// Gets the row enumerator.
        /// </summary>
        /// <returns></returns>
        public IEnumerator<IGridRow> GetEnumerator()
        {
            return _rows.GetEnumerator();
        }

        /// <summary>
        /// Gets the empty row indexes.
        /// </summary>
        /// <value>The empty row indexes.</value>
        public HashSet<int> EmptyRowIndexes
        {
            get { return _emptyRowIndexes; }
        }

        /// <summary>
        /// Gets the number of rows in this grid.
        /// </summary>
        /// <value>The row count.</value>
        public int RowCount
        {
            get { return _rows.Count; }
        }

        /// <summary>
        /// Gets the number of columns in this grid.
        /// </summary>
        /// <value>The column count.</value>
        public int ColumnCount
        {
            get { return this._typeHandlers.Count; }
        }

        /// <summary>
        /// Gets the column/type mapping.
        /// </summary>
        /// <value>The type handlers.</value>
        public IList<ITypeHandler> TypeHandlers
        {
            get { return _typeHandlers; }
        }

        /// <summary>
        /// Sorts this grid based on the sort keys provided.
        /// </summary>
        /// <param name="gridSortKeys">The grid sort keys.</param>
        /// <exception cref="NotSupportedException"></exception>
        public void Sort(IEnumerable<GridSortKey> gridSortKeys)
        {
            // Rows must stay in difference-log order for the empty row indexes to remain valid.
            throw new NotSupportedException();
        }

        /// <summary>
        /// Determines whether this grid is sorted based on the sort keys provided.
        /// </summary>
        /// <param name="gridSortKeys">The grid sort keys.</param>
        /// <returns>
        /// 	<c>true</c> if this instance is sorted; otherwise, <c>false</c>.
        /// </returns>
        public bool IsSorted(IEnumerable<GridSortKey> gridSortKeys)
        {
            return this.IsSorted(gridSortKeys, false);
        }

        /// <summary>
        /// Determines whether this grid is sorted based on the sort keys provided.
        /// </summary>
        /// <param name="gridSortKeys">The grid sort keys.</param>
        /// <param name="forUniqueKeys">if set to <c>true</c>[for unique keys].</param>
        /// <returns>
        /// 	<c>true</c> if this instance is sorted; otherwise, <c>false</c>.
        /// </returns>
        public bool IsSorted(IEnumerable<GridSortKey> gridSortKeys, bool forUniqueKeys)
        {
            // the difference log is never sorted
            return false;
        }

        /// <summary>
        /// Creates the compatible grid.
        /// </summary>
        /// <param name="validationFailureRows">Future list to be filled with rows indicating validation failures</param>
        /// <returns></returns>
        /// <exception cref="NotSupportedException"></exception>
        public IGrid CreateCompatibleGrid(IList<IGridRow> validationFailureRows)
        {
            throw new NotSupportedException();
        }
        #endregion
        #endregion

        #region IDisposable Members
        /// <summary>
        /// Releases unmanaged resources and performs other cleanup operations before the
        /// <see cref="DifferenceLogGrid"/> is reclaimed by garbage collection.
        /// </summary>
        ~DifferenceLogGrid()
        {
            // Do not re-create Dispose clean-up code here.
            // Calling Dispose(false) is optimal in terms of
            // readability and maintainability.
            this.Dispose(false);
        }


        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            // Dispose of the resources
            this.Dispose(true);

            // Take yourself off the Finalization queue.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// <param name="disposing">
        /// <c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged
        ///   resources.
        /// </param>
        protected virtual void Dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if (!this._disposed)
            {
                // If disposing equals true, dispose of the managed resources.
                if (disposing)
                {
                    // dispose of the managed resources
                    _rows.Clear();
                    // _typeHandlers and _emptyRowIndexes are not cleared, so ColumnCount and
                    // EmptyRowIndexes still report values after disposal while RowCount drops to
                    // zero.
                    _columnMappings.Clear();
                }

                // Note disposing has been done.
                this._disposed = true;
            }
        }
        #endregion

        #region IEnumerable Members
        /// <summary>
        /// Returns an enumerator that iterates through a collection.
        /// </summary>
        /// <returns>
        /// An <see cref="T:System.Collections.IEnumerator"/> object that can be used to iterate through the collection.
        /// </returns>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
        #endregion
    }
}
