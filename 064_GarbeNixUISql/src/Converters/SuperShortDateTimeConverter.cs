namespace GarbeNix.UI.Sql.Converters
{
    using System;
    using System.Globalization;
    using System.Windows.Data;

    /// <summary>
    /// Converts a date time to a string version without seconds and timezone information
    /// </summary>
    [ValueConversion(typeof(DateTime), typeof(string))]
    public class SuperShortDateTimeConverter : IValueConverter
    {
        #region Constants

        /// <summary>
        /// The default date time format
        /// </summary>
        private const string OtherFormat = "dd/MM H:mm";

        /// <summary>
        /// The short format exclusive to the United States
        /// </summary>
        private const string ShortUnitedStatesFormat = "MM/dd H:mm";

        /// <summary>
        /// Culture info when formatting for the United States
        /// </summary>
        private const string UnitedStatesCultureName = "EN-US";

        #endregion

        #region Public Methods and Operators

        /// <inheritdoc />
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Any value that is not a DateTime, including null, yields null, so the target shows
            // nothing.
            if (!(value is DateTime))
            {
                return null;
            }

            var dateTimeValue = (DateTime)value;

            // When considering formatting culture, we will only be using time and date and not any other regional settings.
            if (culture == null || string.IsNullOrWhiteSpace(culture.Name) || 0 == string.Compare(culture.Name, UnitedStatesCultureName, StringComparison.OrdinalIgnoreCase))
            {
                // A null culture, a culture with an empty name (the invariant culture) and en-US,
                // compared case-insensitively, all get month-first ordering. For example, 5 March
                // at 14:07 shows as 03/05 14:07.
                return dateTimeValue.ToString(ShortUnitedStatesFormat, CultureInfo.CurrentCulture);
            }

            // Every other culture gets day-first ordering, so the same moment shows as 05/03
            // 14:07. The "/" and ":" separators come from the current culture, not the culture
            // passed in.
            return dateTimeValue.ToString(OtherFormat, CultureInfo.CurrentCulture);
        }

        /// <inheritdoc />
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }

        #endregion
    }
}
