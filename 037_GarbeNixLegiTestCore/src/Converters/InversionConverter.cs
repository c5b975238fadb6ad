/*
 * Binding converter that returns the logical negation of a bool.
 */
namespace GarbeNix.LegiTest.Core.Converters
{
    using System;
    using System.Globalization;
    using System.Windows.Data;

    public class InversionConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            bool? input = value as bool?;
            // Null or non-bool input counts as false, so it yields true; the reverse direction
            // throws.
            return !(input == true);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
