/*
 * Maps a bool to one of two configurable strings: true gives TrueValue, and false or any non-bool
 * value gives FalseValue. Converting back yields true only when the value equals TrueValue, so
 * FalseValue and any other text both become false.
 */
namespace GarbeNix.CarbonFramework.UI.Converters
{
    using System;
    using System.Windows.Data;

    public class BoolToValueConverter : IValueConverter
    {
        #region Public Properties

        public string FalseValue { get; set; }
        public string TrueValue { get; set; }

        #endregion ## Public Properties ##

        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value is bool)
            {
                return ((bool)value) ? TrueValue : FalseValue;
            }

            return FalseValue;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return value != null && value.Equals(TrueValue);
        }

        #endregion ## IValueConverter Members ##
    }
}
