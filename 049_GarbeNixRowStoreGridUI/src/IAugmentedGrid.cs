using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Media;
using GarbeNix.Common.Sql.DataGrid.Formatting;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.RowStoreGrid.UI
{
    /// <summary>
    /// Describes an underlying grid.
    /// </summary>
    public interface IAugmentedGrid : IDisposable, INotifyPropertyChanged
    {
        /// <summary>
        /// Gets the view of the table.
        /// </summary>
        /// <value>
        /// The grid.
        /// </value>
        IGrid Grid { get; }


        /// <summary>
        /// Gets the color palette
        /// </summary>
        /// <value>
        /// The colors.
        /// </value>
        GridHighlightColors Colors { get; }

        /// <summary>
        /// Gets the formatting ruleset.
        /// </summary>
        /// <value>
        /// The data formats.
        /// </value>
        CacheableRowItemProperties DataFormats { get; }

        /// <summary>
        /// Gets the row colors.
        /// </summary>
        /// <value>
        /// The highlights.
        /// </value>
        IDictionary<int, Color> RowHighlights { get; }

        /// <summary>
        /// Gets the cell colors.
        /// </summary>
        /// <value>
        /// The cell colors.
        /// </value>
        IDictionary<CellReference, Color> CellHighlights { get; }

        /// <summary>
        /// Gets the key indexes.
        /// </summary>
        /// <value>
        /// The key indexes.
        /// </value>
        ISet<int> KeyIndexes { get; }

        /// <summary>
        /// Gets the faded indexes.
        /// </summary>
        /// <value>
        /// The faded indexes.
        /// </value>
        ISet<int> FadedIndexes { get; }
    }
}
