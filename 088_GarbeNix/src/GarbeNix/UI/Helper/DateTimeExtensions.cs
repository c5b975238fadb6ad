using System;
using System.Globalization;

namespace GarbeNix.UI.Helper
{
    /// <summary>
    /// Start-of-period dates for the date-range presets; each result is a date with no time part.
    /// </summary>
    public static class DateTimeExtensions
    {
        /// <summary>The first day of the week holding <paramref name="dateTime"/>, as the culture
        /// counts weeks (Sunday in en-US, Monday in most of Europe).</summary>
        public static DateTime StartOfWeek(this DateTime dateTime, CultureInfo culture)
        {
            if (culture == null)
            {
                throw new ArgumentNullException("culture");
            }

            var daysSinceStart = (7 + (dateTime.DayOfWeek - culture.DateTimeFormat.FirstDayOfWeek)) % 7;
            return dateTime.Date.AddDays(-daysSinceStart);
        }

        public static DateTime StartOfMonth(this DateTime dateTime)
        {
            return new DateTime(dateTime.Year, dateTime.Month, 1, 0, 0, 0, dateTime.Kind);
        }

        public static DateTime StartOfYear(this DateTime dateTime)
        {
            return new DateTime(dateTime.Year, 1, 1, 0, 0, 0, dateTime.Kind);
        }
    }
}
