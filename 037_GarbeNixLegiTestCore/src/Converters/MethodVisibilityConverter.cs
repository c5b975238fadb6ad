/*
 * Converter that shows an element only when the bound value's text is Post, Put or Delete,
 * compared case-insensitively, and collapses it for anything else.
 */
namespace GarbeNix.LegiTest.Core.Converters
{
    using System;
    using System.Globalization;
    using System.Windows;
    using System.Windows.Data;

    public class MethodVisibilityConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null)
            {
                return Visibility.Collapsed;
            }

            // Any type works through ToString, so an enum member Post or the string "post" both
            // show; null collapses before this call.
            return GetVisibility(value.ToString());
        }

        private static Visibility GetVisibility(string value)
        {
            if (string.Equals(value, "Post", StringComparison.OrdinalIgnoreCase)
                || string.Equals(value, "Put", StringComparison.OrdinalIgnoreCase)
                || string.Equals(value, "Delete", StringComparison.OrdinalIgnoreCase))
            {
                return Visibility.Visible;
            }

            return Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The reverse direction yields UnsetValue, so the binding leaves its source unchanged.
            return DependencyProperty.UnsetValue;
        }
    }
}
