namespace GarbeNix.Common.Sql.Helper
{
    using System;
    using System.ComponentModel;
    using System.Globalization;
    using System.Text;

    /// <summary>
    /// Provides convenience methods for DateTime string conversions.
    /// </summary>
    [Localizable(false)]
    public static class DateTimeFormatter
    {

        /// <summary>
        /// Gets the format for the date Audit time.
        /// </summary>
        /// <value>The audit time format.</value>
        public static string AuditTimeFormat
        {
            get
            {
                // Sortable without separators, with milliseconds; 2024-03-05 14:07:09.123 becomes
                // "20240305140709.123".
                return "yyyyMMddHHmmss.fff";
            }
        }

        /// <summary>
        /// Returns the DateTime value represented as a ISO 8601 formatted DateTimeFormatter that can be used as an audit flag
        /// </summary>
        /// <param name="dateTime">The DateTimeFormatter containing the value to convert to a string</param>
        /// <returns>A string that represents the DateTimeFormatter converted to a string that may be placed in the database</returns>
        /// <remarks>The format of the returned string will NOT be a localized version of the DateTimeFormatter</remarks>
        public static string GetAuditTimeString(this DateTime dateTime)
        {
            // The invariant culture keeps digits and the calendar fixed no matter which culture
            // the thread uses.
            return dateTime.ToString(DateTimeFormatter.AuditTimeFormat, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Returns the DateTime value represented as a human readable ISO formatted DateTimeFormatter
        /// </summary>
        /// <param name="dateTime">The DateTimeFormatter containing the value to convert to a string</param>
        /// <returns>A string that represents the DateTimeFormatter converted to a string that may be placed in the database</returns>
        /// <remarks>The format of the returned string will NOT be a localized version of the DateTimeFormatter</remarks>
        public static string GetCompletionDateString(this DateTime dateTime)
        {
            return dateTime.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Returns the DateTime value represented as a ISO 8601 formatted DateTimeFormatter that contains the
        /// full DateTimeFormatter value with millisecond precision.
        /// </summary>
        /// <param name="dateTime">The DateTimeFormatter containing the value to convert to a string</param>
        /// <returns>A string that represents the DateTimeFormatter converted to a string that may be placed in the database</returns>
        /// <remarks>The format of the returned string will NOT be a localized version of the DateTimeFormatter</remarks>
        public static string GetCompletionTimeString(this DateTime dateTime)
        {
            // Note that this uses slashes, so it is not the separator-free ISO form; 2024-03-05
            // 14:07:09.123 becomes "2024/03/05 14:07:09.123".
            return dateTime.ToString("yyyy/MM/dd HH:mm:ss.fff", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Gets the date text addition.
        /// </summary>
        /// <param name="date">The date.</param>
        /// <returns>String value</returns>
        public static string GetDateTextAddition(DateTime date)
        {
            // English ordinal suffix for the day of the month. Days 11, 12 and 13 have tens == 1
            // and so take "th"; 1, 21 and 31 give "st", 22 gives "nd", and 23 gives "rd".
            int day = date.Day;
            int mod = day % 10;
            int tens = day / 10;

            switch (mod)
            {
                case 1:
                    return tens != 1 ? "st" : "th";
                case 2:
                    return tens != 1 ? "nd" : "th";
                case 3:
                    return tens != 1 ? "rd" : "th";
                default:
                    return "th";
            }
        }

        /// <summary>
        /// Returns the DateTime value represented as a ISO 8601 formatted DateTimeFormatter that can be placed in a database's DateTimeFormatter storage types
        /// </summary>
        /// <param name="dateTime">The DateTimeFormatter containing the value to convert to a string</param>
        /// <returns>A string that represents the DateTimeFormatter converted to a string that may be placed in the database</returns>
        /// <remarks>The format of the returned string will NOT be a localized version of the DateTimeFormatter</remarks>
        public static string GetIsoDateString(this DateTime dateTime)
        {
            return dateTime.ToString("yyyyMMdd", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Returns the DateTime value represented as a ISO 8601 formatted DateTimeFormatter that contains the
        /// full DateTimeFormatter value with millisecond precision.
        /// </summary>
        /// <param name="dateTime">The DateTimeFormatter containing the value to convert to a string</param>
        /// <returns>A string that represents the DateTimeFormatter converted to a string that may be placed in the database</returns>
        /// <remarks>The format of the returned string will NOT be a localized version of the DateTimeFormatter</remarks>
        public static string GetIsoTimeString(this DateTime dateTime)
        {
            // Millisecond precision, for example "20240305 14:07:09.123". The last digits beyond
            // milliseconds are truncated, not rounded.
            return dateTime.ToString("yyyyMMdd HH:mm:ss.fff", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Returns the DateTime value represented as a ISO 8601 formatted DateTimeFormatter that contains the
        /// full DateTimeFormatter value with millisecond precision.
        /// </summary>
        /// <param name="dateTime">The DateTimeFormatter containing the value to convert to a string</param>
        /// <returns>A string that represents the DateTimeFormatter converted to a string that may be placed in the database</returns>
        /// <remarks>The format of the returned string will NOT be a localized version of the DateTimeFormatter</remarks>
        public static string GetIsoTimeStringPrecise(this DateTime dateTime)
        {
            // Seven fractional digits, the full tick resolution of DateTime, for example "20240305
            // 14:07:09.1234567".
            return dateTime.ToString("yyyyMMdd HH:mm:ss.fffffff", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Gets the minimal time string.
        /// </summary>
        /// <param name="time">The time.</param>
        /// <returns>String value</returns>
        public static string GetMinimalTimeString(this TimeSpan time)
        {
            // Only the Hours, Minutes and Seconds components are used. Days and milliseconds are
            // dropped, so 1 day 2 h gives "2 hours", and a span under one second gives an empty
            // string. Negative components are skipped.
            StringBuilder builder = new StringBuilder();

            if (time.Hours > 0)
            {
                // Concatenation uses the current culture for the number, though these are small
                // positive ints.
                builder.Append(time.Hours + " hour");
                if (time.Hours != 1)
                {
                    builder.Append("s");
                }
            }

            if (time.Minutes > 0)
            {
                // The separator goes in only after an earlier part, so 0 h 1 min 5 s gives "1
                // minute, 5 seconds" with no leading comma.
                if (builder.Length > 0)
                {
                    builder.Append(", ");
                }

                builder.Append(time.Minutes + " minute");
                if (time.Minutes != 1)
                {
                    builder.Append("s");
                }
            }

            if (time.Seconds > 0)
            {
                if (builder.Length > 0)
                {
                    builder.Append(", ");
                }

                builder.Append(time.Seconds + " second");
                if (time.Seconds != 1)
                {
                    builder.Append("s");
                }
            }

            return builder.ToString();
        }

        /// <summary>
        /// Gets the time string.
        /// </summary>
        /// <param name="time">The time.</param>
        /// <param name="includeMilliseconds">Whether to include <c>MilliSeconds</c> in the string or not.</param>
        /// <returns>String value</returns>
        public static string GetTimeString(this TimeSpan time, bool includeMilliseconds)
        {
            StringBuilder timeSpanBuilder = new StringBuilder(16);
            // Hours is only the hours component of the span, not total hours, so 1 day 3 h prints
            // "3:…". Hours are not padded; minutes and seconds are padded to 2 digits, so 3 h 4
            // min 5 s 7 ms gives "3:04:05.007".
            timeSpanBuilder.Append(Convert.ToInt32(time.Hours).ToString(CultureInfo.InvariantCulture));
            timeSpanBuilder.Append(":");
            timeSpanBuilder.Append(time.Minutes.ToString(CultureInfo.InvariantCulture).PadLeft(2, '0'));
            timeSpanBuilder.Append(":");
            timeSpanBuilder.Append(time.Seconds.ToString(CultureInfo.InvariantCulture).PadLeft(2, '0'));
            if (includeMilliseconds)
            {
                timeSpanBuilder.Append(".");
                timeSpanBuilder.Append(time.Milliseconds.ToString(CultureInfo.InvariantCulture).PadLeft(3, '0'));
            }

            return timeSpanBuilder.ToString();
        }
    }
}
