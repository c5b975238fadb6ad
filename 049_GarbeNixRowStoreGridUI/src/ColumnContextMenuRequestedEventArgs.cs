using System;
using Telerik.Windows.Controls;

namespace GarbeNix.RowStoreGrid.UI
{
    /// <summary>
    /// Represents an argument for a control that requests a
    /// context menu for a column.
    /// </summary>
    public class ColumnContextMenuRequestedEventArgs: EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ColumnContextMenuRequestedEventArgs"/> class.
        /// </summary>
        /// <param name="columnIndex">Index of the column.</param>
        public ColumnContextMenuRequestedEventArgs(int columnIndex)
        {
            // This is the header's display index, the position shown on screen rather than the
            // position in the data.
            ColumnIndex = columnIndex;
        }

        /// <summary>
        /// Gets the index of the column that has been requested.
        /// </summary>
        /// <value>The index of the column.</value>
        public int ColumnIndex { get; }

        /// <summary>
        /// Gets or sets the menu to use as the context menu.
        /// </summary>
        /// <value>The menu.</value>
        public RadContextMenu Menu { get; set; }
    }
}
