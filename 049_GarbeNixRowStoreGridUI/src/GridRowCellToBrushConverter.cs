using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;

namespace GarbeNix.RowStoreGrid.UI
{
    /// <summary>
    /// A converter to determine which color an <see cref="OwnerGridRow"/>
    /// is highlighted with.
    /// </summary>
    public class GridRowCellToBrushConverter: IValueConverter
    {
        /// <summary>
        /// Brushes are shared across every converter and kept for the life of the process, one per
        /// distinct colour.
        /// </summary>
        private static readonly Dictionary<Color, Brush> Brushes = new Dictionary<Color, Brush>();
        private readonly int _index;

        /// <summary>
        /// Initializes a new instance of the <see cref="GridRowCellToBrushConverter"/> class.
        /// </summary>
        /// <param name="index">The index.</param>
        public GridRowCellToBrushConverter(int index)
        {
            _index = index;
        }

        /// <summary>
        /// Converts a value. 
        /// </summary>
        /// <param name="value">The value produced by the binding source.</param>
        /// <param name="targetType">The type of the binding target property.</param>
        /// <param name="parameter">The converter parameter to use.</param>
        /// <param name="culture">The culture to use in the converter.</param>
        /// <returns>
        /// A converted value. If the method returns null, the valid null value is used.
        /// </returns>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A value that is not an OwnerGridRow gives no colour.
            var color = (value as OwnerGridRow)?.HighlightColor(_index);
            if (color.HasValue)
            {
                Brush brush;
                if (!Brushes.TryGetValue(color.Value, out brush))
                {
                    brush = new SolidColorBrush(color.Value);
                    Brushes[color.Value] = brush;
                }
                return brush;
            }

            // UnsetValue makes the setter fall back to the cell's default background instead of
            // using a null brush.
            return DependencyProperty.UnsetValue;
        }

        /// <summary>
        /// Converts a value. 
        /// </summary>
        /// <param name="value">The value that is produced by the binding target.</param>
        /// <param name="targetType">The type to convert to.</param>
        /// <param name="parameter">The converter parameter to use.</param>
        /// <param name="culture">The culture to use in the converter.</param>
        /// <returns>
        /// A converted value. If the method returns null, the valid null value is used.
        /// </returns>
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }

    }
}
