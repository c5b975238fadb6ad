/*
 * WPF converter that maps a bool to an opacity: full when the value differs from a bool parameter,
 * dimmed otherwise.
 */
namespace GarbeNix.LegiTest.Core.Converters
{
    using System;
    using System.Globalization;
    using System.Windows.Data;

    public class BoolToOpacityConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            bool input = value as bool? == true;
            bool pValue = parameter as bool? == true;

            double opacity;
            // A bool or non-numeric parameter fails TryParse, so the dim level falls back to 0.5.
            if (parameter == null || !Double.TryParse(parameter.ToString(), out opacity))
            {
                opacity = 0.5D;
            }

            // Example: value true with a null parameter gives 1; value false with a null parameter
            // gives 0.5.
            return (input == false && pValue) || (input && pValue == false) ? 1D : opacity;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
