namespace GarbeNix.LegiTest.Core.Converters
{
    using GarbeNix.Common.Sql.RowStoreGrid;
    using GarbeNix.LegiTest.Core.Wizards.InteractiveComparison;
    using GarbeNix.LegiTest.DataComparison.Comparison;
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using System.Windows.Data;

    /// <summary>Displays the text display in PairedColumnEntry or AggregationResultWrapper</summary>
    public class PairedColumnEntryConverter : IValueConverter
    {
        #region Properties
        /// <summary>The collection of columns from the left data source</summary>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Should be settable.")]
        public IList<GridColumn> LeftColumns { get; set; }

        /// <summary> The collection of columns from the right data source </summary>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Should be settable.")]
        public IList<GridColumn> RightColumns { get; set; }
        #endregion

        #region IValueConverter

        /// <summary>Converts a value.</summary>
        /// <returns>A converted value. If the method returns null, the valid null value is used.</returns>
        /// <param name="value">The value produced by the binding source.</param>
        /// <param name="targetType">The type of the binding target property.</param>
        /// <param name="parameter">The converter parameter to use.</param>
        /// <param name="culture">The culture to use in the converter.</param>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Both branches label a pair as "Left -> Right" when the names differ and as the
            // single name when they match, e.g. "Id -> ID" gives just "Id".
            if (value is IPairedColumnEntry)
            {
                IPairedColumnEntry entry = value as IPairedColumnEntry;
                string leftText = GetLeftColumnName(entry.LeftColumnIndex);
                string rightText = GetRightColumnName(entry.RightColumnIndex);
                if(!string.Equals(leftText, rightText, StringComparison.OrdinalIgnoreCase))
                {
                    return string.Format(CultureInfo.CurrentCulture, "{0} -> {1}", leftText, rightText);
                }
                else
                {
                    return leftText;
                }
            }
            else if (value is AggregationResultWrapper)
            {
                AggregationResultWrapper aggregationResultWrapper = value as AggregationResultWrapper;
                string leftText = GetLeftColumnName(aggregationResultWrapper.LeftColumnIndex);
                string rightText = GetRightColumnName(aggregationResultWrapper.RightColumnIndex);
                if (!string.Equals(leftText, rightText, StringComparison.OrdinalIgnoreCase))
                {
                    return string.Format(CultureInfo.CurrentCulture, "{0} -> {1}", leftText, rightText);
                }
                else
                {
                    return leftText;
                }
            }

            // Any other value type shows as empty text.
            return string.Empty;
        }

        /// <summary>
        /// Falls back to "Column n" when columns are not set or the index is outside the list, e.g.
        /// index 5 with 3 columns gives "Column 5".
        /// </summary>
        private string GetLeftColumnName(int leftIndex)
        {            
            // A null or empty list takes the fallback, so an index is only used when columns
            // exist.
            if(LeftColumns != null && LeftColumns.Any())
            {
                if(leftIndex < 0 || leftIndex >= LeftColumns.Count)
                {
                    return string.Format(CultureInfo.CurrentCulture, "Column {0}", leftIndex);
                }
                else
                {
                    // Returns the column's Text, which may itself be null.
                    return LeftColumns[leftIndex].Text;
                }
            }
            else
            {
                return string.Format(CultureInfo.CurrentCulture, "Column {0}", leftIndex);
            }                 
        }

        /// <summary>
        /// Same fallback rules as the left side, applied to the right-hand columns.
        /// </summary>
        private string GetRightColumnName(int rightIndex)
        {
            if (RightColumns != null && RightColumns.Any())
            {
                if(rightIndex < 0 || rightIndex >= RightColumns.Count)
                {
                    return string.Format(CultureInfo.CurrentCulture, "Column {0}", rightIndex);
                }
                else
                {
                    return RightColumns[rightIndex].Text;
                }
            }
            else
            {
                return string.Format(CultureInfo.CurrentCulture, "Column {0}", rightIndex);
            }
        }

        /// <summary>Converts a value.</summary>
        /// <returns>A converted value. If the method returns null, the valid null value is used.</returns>
        /// <param name="value">The value that is produced by the binding target.</param>
        /// <param name="targetType">The type to convert to.</param>
        /// <param name="parameter">The converter parameter to use.</param>
        /// <param name="culture">The culture to use in the converter.</param>
        /// <exception cref="NotImplementedException"></exception>
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
        #endregion
    }
}
