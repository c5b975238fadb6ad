/*
 * Converts a bool to a WPF Visibility and back for bindings. Passing the string "true" as the
 * converter parameter inverts the mapping, so true hides and false shows.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace App.Ssas.TestSuiteWizard
{
    internal class BoolToVisibilityConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var nullable = value as bool?;
            // Anything that is not a boxed bool, including null, counts as false, so it gives
            // Collapsed unless the inverting parameter is set.
            bool isTrue = nullable.HasValue ? nullable.GetValueOrDefault() : false;
            if ((parameter != null ? parameter.ToString() : null) == "true")
                return isTrue ? Visibility.Collapsed : Visibility.Visible;
            return isTrue ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var nullable = value as Visibility?;
            // Values that are not a Visibility read as Collapsed. Hidden matches neither target,
            // so it returns false both normally and when inverted.
            Visibility visibility = nullable.HasValue ? nullable.GetValueOrDefault() : Visibility.Collapsed;
            if ((parameter != null ? parameter.ToString() : null) == "true")
                return visibility == Visibility.Collapsed;
            return visibility == Visibility.Visible;
        }
    }
}
