using System;
using System.ComponentModel;
using System.Windows.Media;
using GarbeNix.Common.Sql.DataGrid;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.RowStoreGrid.UI
{
    /// <summary>
    /// A class which represents a row in an <see cref="IAugmentedGrid"/>.
    /// </summary>
    /// <seealso cref="INotifyPropertyChanged" />
    public class OwnerGridRow: INotifyPropertyChanged
    {
        private IGridRow _row;
        private IAugmentedGrid _grid;
        private readonly int _rowIndex;

        /// <summary>
        /// Initializes a new instance of the <see cref="OwnerGridRow"/> class.
        /// </summary>
        /// <param name="row">The row.</param>
        /// <param name="grid">The grid.</param>
        /// <param name="rowIndex">Index of the row.</param>
        public OwnerGridRow(IGridRow row, IAugmentedGrid grid, int rowIndex)
        {
            if (row == null) throw new ArgumentNullException("row");
            if (grid == null) throw new ArgumentNullException("grid");

            _row = row;
            _grid = grid;
            _rowIndex = rowIndex;
        }

        /// <summary>
        /// Occurs when a property value changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Gets the <see cref="System.String" /> with the specified index.
        /// </summary>
        /// <value>
        /// The <see cref="System.String"/>.
        /// </value>
        /// <param name="index">The index.</param>
        /// <returns>The string</returns>
        public string this[int index]
        {
            get
            {
                // After Cleanup or disposal the row draws as empty text instead of throwing.
                if (_grid?.Grid != null && _grid?.DataFormats != null)
                {
                    // The column's data type name comes from the type handler at the same index,
                    // so handlers and row values must line up one to one.
                    return ObjectFormatter.GetFormattedString(_row[index], _grid.DataFormats,
                        _grid.Grid.TypeHandlers[index].DataTypeName);
                }

                return string.Empty;
            }
        }

        /// <summary>
        /// Determines which color should indicate the row's column value.
        /// </summary>
        /// <param name="columnIndex">Index of the column.</param>
        /// <returns>The highlight color, or null when the cell is not highlighted.</returns>
        public Color? HighlightColor(int columnIndex)
        {
            Color cellColor;
            // A row highlight wins over a cell highlight, and both win over the null-value colour.
            if (_grid.RowHighlights.TryGetValue(_rowIndex, out cellColor) ||
                _grid.CellHighlights.TryGetValue(new CellReference(columnIndex, _rowIndex), out cellColor))
            {
                return cellColor;
            }

            // A database null is tinted only when no row or cell colour applies; if
            // Colors.NullCell is null, the cell keeps its normal background.
            if (_row[columnIndex] == DBNull.Value)
            {
                return _grid.Colors.NullCell;
            }

            return null;
        }

        /// <summary>
        /// Dropping the references lets a discarded grid be collected; the empty property name
        /// tells bindings that every property changed, so the indexer then returns empty strings.
        /// </summary>
        public void Cleanup()
        {
            _row = null;
            _grid = null;
            OnPropertyChanged(string.Empty);
        }

        /// <summary>
        /// Called when a property value has changed.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        protected virtual void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
