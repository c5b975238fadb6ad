namespace GarbeNix.LegiTest.Core.Converters
{
    using System;
    using System.Globalization;
    using System.Windows.Data;

    public class BoolToStringConverter : IValueConverter
    {
        #region Implementation of IValueConverter

        /// <summary>Converts a value.</summary>
        /// <returns>A converted value. If the method returns null, the valid null value is used.</returns>
        /// <param name="value">The value produced by the binding source.</param>
        /// <param name="targetType">The type of the binding target property.</param>
        /// <param name="parameter">The converter parameter to use.</param>
        /// <param name="culture">The culture to use in the converter.</param>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Null and non-bool values show as "false".
            if (!(value is bool) || !(bool)value)
            {
                return "false";
            }

            return "true";
        }

        /// <summary>Converts a value.</summary>
        /// <returns>A converted value. If the method returns null, the valid null value is used.</returns>
        /// <param name="value">The value that is produced by the binding target.</param>
        /// <param name="targetType">The type to convert to.</param>
        /// <param name="parameter">The converter parameter to use.</param>
        /// <param name="culture">The culture to use in the converter.</param>
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            string stringValue = value as string;
            // Only "true" in any letter case gives true; surrounding spaces, null or other text
            // give false.
            return stringValue != null && !string.IsNullOrWhiteSpace(stringValue) && stringValue.Equals("true", StringComparison.OrdinalIgnoreCase);            
        }
        #endregion
    }
}
