using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace GarbeNix.UI.Sql.Converters
{
    [ValueConversion(typeof (string), typeof (bool))]
    [ValueConversion(typeof (string), typeof (Visibility))]
    public class IsStringNullEmptyOrWhiteSpaceConverter : IValueConverter
    {
        [SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "OK")]
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // let the parameter indicate what we want the return value to be
            // if true, you are null if null, empty if empty
            // if false, you are null if not null, empty if not empty
            // (doesn't make sense to check for not null but empty)
            bool inverseBool = true;
            if (parameter == null || !Boolean.TryParse(parameter.ToString().ToLowerInvariant(), out inverseBool))
            {
                inverseBool = true;
            }

            // Non-string values are judged by their ToString text.
            bool stringIsNullOrEmpty = value == null || string.IsNullOrWhiteSpace(value.ToString())
                                           ? inverseBool
                                           : !inverseBool;

            if (targetType == typeof (Visibility))
            {
                return stringIsNullOrEmpty ? Visibility.Visible : Visibility.Collapsed;
            }

            return stringIsNullOrEmpty;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
