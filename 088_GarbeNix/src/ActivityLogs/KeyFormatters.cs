/*
 * Supplies culture-independent converters that turn keys into text. A Guid becomes its hyphenated
 * "D" form, and an int becomes its "G" digits under the invariant culture, so -42 gives "-42" on
 * every machine. A string passes through unchanged. KeyParsers supplies the reverse conversions.
 */
namespace ActivityLogs
{
    using System;
    using System.ComponentModel;
    using System.Globalization;

    [Localizable(false)]
    internal static class KeyFormatters
    {
        #region Public Properties
        public static Func<Guid, string> GuidFormatter
        {
            get
            {
                return x => x.ToString("D", CultureInfo.InvariantCulture);
            }
        }

        public static Func<int, string> IntFormatter
        {
            get
            {
                return x => x.ToString("G", CultureInfo.InvariantCulture);
            }
        }

        public static Func<string, string> StringFormatter
        {
            get
            {
                return x => x;
            }
        }
        #endregion
    }
}
