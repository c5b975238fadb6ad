using System;
using System.Collections;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Data;

namespace GarbeNix.UI.Sql.Converters
{
    [ValueConversion(typeof (IEnumerable), typeof (Visibility))]
    [ValueConversion(typeof (IEnumerable), typeof (bool))]
    public class IsEnumerableNullOrEmptyConverter : IValueConverter
    {
        [SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "OK")]
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // let the parameter indicate what we want the return value to be
            // if true, you are null if null, empty if empty
            // if false, you are null if not null, empty if not empty
            // (doesn't make sense to check for not null but empty)
            bool inverseBool;
            // Unparsable text falls back to true, the null-or-empty test.
            if (parameter == null || !Boolean.TryParse(parameter.ToString().ToLowerInvariant(), out inverseBool))
            {
                inverseBool = true;
            }

            var list = value as IEnumerable;


            // if we have no list, return true if we want the list to be null (or not empty, in this case)
            if (list == null)
            {
                // A null or non-enumerable value passes the default test and fails the inverted
                // one.
                if (targetType == typeof (Visibility))
                {
                    return inverseBool ? Visibility.Visible : Visibility.Collapsed;
                }
                return inverseBool;
            }

            // Any() stops at the first item, so long sequences are not fully enumerated.
            var emptyList = !list.OfType<object>().Any();

            if (targetType == typeof (Visibility))
            {
                if (inverseBool)
                {
                    // we know we have a list, return visible if we've got one.
                    return emptyList ? Visibility.Visible : Visibility.Collapsed;
                }
                return !emptyList ? Visibility.Visible : Visibility.Collapsed;
            }

            return inverseBool ? emptyList : !emptyList;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
