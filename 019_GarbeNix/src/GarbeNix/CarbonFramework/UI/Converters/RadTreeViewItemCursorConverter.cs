/*
 * A binding converter that gives non-root Telerik tree items a hand cursor and gives root items an
 * arrow. Null and anything that is not a RadTreeViewItem also get the arrow.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Input;
using Telerik.Windows.Controls;

namespace GarbeNix.CarbonFramework.UI.Converters
{
    public class RadTreeViewItemCursorConverter: IValueConverter
    {
        #region Implementation of IValueConverter

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var item = value as RadTreeViewItem;
            if (item == null)
            {
                return Cursors.Arrow;
            }
            if (!item.IsRootItem)
            {
                return Cursors.Hand;
            }
            return Cursors.Arrow;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Only one-way bindings can use this converter.
            throw new NotImplementedException();
        }

        #endregion
    }
}
