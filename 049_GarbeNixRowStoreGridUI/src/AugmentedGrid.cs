using System;
using System.Collections.Generic;
using System.Windows.Media;
using GalaSoft.MvvmLight;
using GarbeNix.Common.Sql.DataGrid.Formatting;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.RowStoreGrid.UI
{
    /// <summary>
    /// A wrapper class around <see cref="IGrid"/>.
    /// </summary>
    public class AugmentedGrid : ViewModelBase, IAugmentedGrid
    {
        private bool _disposed;

        /// <summary>
        /// Initializes a new instance of the <see cref="AugmentedGrid"/> class.
        /// </summary>
        /// <param name="grid">The grid.</param>
        /// <param name="colors">The additional highlight colors</param>
        /// <exception cref="ArgumentNullException">grid</exception>
        public AugmentedGrid(IGrid grid, GridHighlightColors colors)
        {
            // Both arguments are required because rows read Grid and Colors without null checks
            // while drawing.
            if (grid == null) throw new ArgumentNullException("grid");
            if (colors == null) throw new ArgumentNullException("colors");
            Grid = grid;
            Colors = colors;
            // Row highlights are keyed by row position in the grid, which must match the index
            // OwnerGridRow is given.
            RowHighlights = new Dictionary<int, Color>();
            CellHighlights = new Dictionary<CellReference, Color>();
            // Formats start empty; the setter lets the host replace them, and a null value makes
            // every cell text empty.
            DataFormats = new CacheableRowItemProperties();
            KeyIndexes = new HashSet<int>();
            FadedIndexes = new HashSet<int>();
        }

        /// <summary>
        /// Gets the grid.
        /// </summary>
        /// <value>
        /// The grid.
        /// </value>
        public IGrid Grid { get; private set; }

        /// <summary>
        /// Gets the color palette
        /// </summary>
        /// <value>
        /// The colors.
        /// </value>
        public GridHighlightColors Colors { get; }

        /// <summary>
        /// Gets or sets the data formats.
        /// </summary>
        /// <value>
        /// The data formats.
        /// </value>
        public CacheableRowItemProperties DataFormats { get; set; }

        /// <summary>
        /// Gets or sets the highlights.
        /// </summary>
        /// <value>
        /// The highlights.
        /// </value>
        public IDictionary<int, Color> RowHighlights { get; private set; }

        /// <summary>
        /// Gets the cell colors.
        /// </summary>
        /// <value>
        /// The cell colors.
        /// </value>
        public IDictionary<CellReference, Color> CellHighlights { get; private set; }

        /// <summary>
        /// Gets the key indexes.
        /// </summary>
        /// <value>
        /// The key indexes.
        /// </value>
        public ISet<int> KeyIndexes { get; }

        /// <summary>
        /// Gets the faded indexes.
        /// </summary>
        /// <value>
        /// The faded indexes.
        /// </value>
        public ISet<int> FadedIndexes { get; }

        /// <summary>
        /// Releases unmanaged resources and performs other cleanup operations before the
        /// <see cref="AugmentedGrid"/> is reclaimed by garbage collection.
        /// </summary>
        ~AugmentedGrid()
        {
            // Only the managed branch releases anything, so finalization just marks the instance
            // as disposed.
            Dispose(false);
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// <param name="disposing">
        /// <c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.
        /// </param>
        protected virtual void Dispose(bool disposing)
        {
            // Repeated calls do nothing after the first.
            if (!_disposed)
            {
                if (disposing)
                {
                    // The wrapped grid is owned here and disposed with this wrapper, so it must
                    // not be shared with another live AugmentedGrid.
                    Grid?.Dispose();
                    RowHighlights?.Clear();
                    CellHighlights?.Clear();
                    // After disposal Grid, RowHighlights and CellHighlights read as null; rows
                    // still holding this wrapper render empty text, and HighlightColor would
                    // throw.
                    Grid = null;
                    RowHighlights = null;
                    CellHighlights = null;
                }
                _disposed = true;
            }
        }
    }
}
