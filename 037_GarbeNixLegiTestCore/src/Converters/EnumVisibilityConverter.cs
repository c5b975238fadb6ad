namespace GarbeNix.LegiTest.Core.Converters
{
    using System;
    using System.Globalization;
    using System.Linq;
    using System.Windows;
    using System.Windows.Data;

    /// <summary>Converts an enum value to a visibility state.</summary>
    public class EnumVisibilityConverter : IValueConverter
    {
        /// <summary>Converts a value.</summary>
        /// <returns>A converted value. If the method returns null, the valid null value is used.</returns>
        /// <param name="value">The value produced by the binding source.</param>
        /// <param name="targetType">The type of the binding target property.</param>
        /// <param name="parameter">The converter parameter to use.</param>
        /// <param name="culture">The culture to use in the converter.</param>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A missing value or parameter always hides the element.
            if (value == null || parameter == null)
            {
                return Visibility.Collapsed;
            }

            // An array parameter lets one element show for several enum values, e.g. {A, B} shows
            // for A or B.
            if (parameter.GetType().IsArray)
            {
                // Equals on boxed enums also needs matching types, so a parameter string such as
                // "A" never matches an enum value.
                return ((Array)parameter).OfType<object>().Any(x => x.Equals(value)) ? Visibility.Visible : Visibility.Collapsed;
            }

            return value.Equals(parameter) ? Visibility.Visible : Visibility.Collapsed;
        }

        /// <summary>Converts a value.</summary>
        /// <returns>A converted value. If the method returns null, the valid null value is used.</returns>
        /// <param name="value">The value that is produced by the binding target.</param>
        /// <param name="targetType">The type to convert to.</param>
        /// <param name="parameter">The converter parameter to use.</param>
        /// <param name="culture">The culture to use in the converter.</param>
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return DependencyProperty.UnsetValue;
        }
    }
}
