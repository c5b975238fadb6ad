using System;
using System.Globalization;

namespace GarbeNix.LegiTest.Core.Helper
{
    public static class DateTimeHelper
    {
        /// <summary>
        /// Midnight of the current UTC day.
        /// </summary>
        public static DateTime ThisMorningUtc()
        {
            return new DateTime(
                DateTime.UtcNow.Year, DateTime.UtcNow.Month, DateTime.UtcNow.Day,
                0, 0, 0, DateTimeKind.Utc);
        }

        /// <summary>
        /// Parses a string into a DateTime value. Returns DateTime.MinValue if the string isn't a valid DateTime.
        /// </summary>
        public static DateTime CreateUtcDateTime(this string value)
        {
            DateTime result;
            // Text without a zone is read as UTC using invariant culture. Null, empty or
            // unparsable input returns MinValue.
            if (!DateTime.TryParse(value, DateTimeFormatInfo.InvariantInfo, DateTimeStyles.AssumeUniversal | DateTimeStyles.AdjustToUniversal, out result))
            {
                return DateTime.MinValue;
            }

            return result;
        }
    }
}
