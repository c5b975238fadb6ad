/*
 * Turns key text back into Guid, int or string values, as the reverse of KeyFormatters. The int
 * parse uses the invariant culture so that it matches IntFormatter's output. Strings come back
 * unchanged.
 */
namespace ActivityLogs
{
    using System;
    using System.Globalization;

    internal static class KeyParsers
    {
        #region Public Properties
        public static Func<string, Guid> GuidParser
        {
            get
            {
                return x => Guid.Parse(x);
            }
        }

        public static Func<string, int> IntParser
        {
            get
            {
                // int.Parse throws FormatException on text that is not a number. It throws
                // OverflowException on values outside the int range, for example "3000000000".
                return x => int.Parse(x, CultureInfo.InvariantCulture);
            }
        }

        public static Func<string, string> StringParser
        {
            get
            {
                return x => x;
            }
        }
        #endregion
    }
}
