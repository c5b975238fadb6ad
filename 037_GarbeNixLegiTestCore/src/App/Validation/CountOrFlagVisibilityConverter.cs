/*
 * WPF value converter that shows an element when the bound value is a true bool or an int above
 * zero, and collapses it otherwise.
 */
namespace App.Validation
{
    using System;
    using System.Globalization;
    using System.Windows;
    using System.Windows.Data;

    internal class CountOrFlagVisibilityConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The as casts yield null for other types, so a string "5" or a boxed long collapses
            // like null, false or 0.
            int? intvalue = value as int?;
            bool? visibility = value as bool?;
            return (visibility.HasValue && visibility.Value) || (intvalue.HasValue && intvalue.Value > 0) ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return null;
        }
    }
}
