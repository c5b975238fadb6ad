using System;
using System.Collections;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Data;

namespace GarbeNix.UI.Sql.Converters
{
    /// <summary>
    /// Compares the item count with the integer parameter; a missing or unparsable parameter means
    /// greater than 0.
    /// </summary>
    public class IsEnumerableCountGreaterThanConverter : IValueConverter
    {
        /// <summary>
        /// Convert an enumerable to a true or false indicating that its length is greater than something.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            int parameterValue;
            if (parameter == null || !Int32.TryParse(parameter.ToString(), out parameterValue))
            {
                parameterValue = 0;
            }

            // if we don't have a collection (or an enumerable we can get a count for)
            int count;
            // ICollection gives Count directly; other enumerables are walked once, and null or
            // non-enumerable values count as 0.
            var list = value as ICollection;
            if (list != null)
            {
                count = list.Count;
            }
            else
            {
                var enumerable = value as IEnumerable;
                count = enumerable == null ? 0 : enumerable.OfType<object>().Count();
            }

            // Example: three items with parameter "2" gives Visible; two items gives Collapsed.
            if (targetType == typeof(Visibility))
            {
                return count > parameterValue ? Visibility.Visible : Visibility.Collapsed;
            }

            return count > parameterValue;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
