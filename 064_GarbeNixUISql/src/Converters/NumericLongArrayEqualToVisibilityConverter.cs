/*
 * Hides an element when every bound value equals a long parsed from the parameter, and shows it
 * otherwise. A missing or unparseable parameter means 0. Any value that is not a boxed long,
 * including a boxed int, counts as 0, so values {5L, "x"} with parameter "5" give Visible.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Data;

namespace GarbeNix.UI.Sql.Converters
{
    public class NumericLongArrayEqualToVisibilityConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (values == null || values.Length < 1)
            {
                return null;
            }

            var x = parameter != null ? parameter.ToString() : null;

            long equalToValue;
            
            if (string.IsNullOrWhiteSpace(x) || !long.TryParse(x, out equalToValue))
            {
                equalToValue = 0L;
            }

            var all = values.Select(val => (val is long) ? (long) val : 0L).All(item => item == equalToValue);

            return all ? Visibility.Collapsed : Visibility.Visible;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
