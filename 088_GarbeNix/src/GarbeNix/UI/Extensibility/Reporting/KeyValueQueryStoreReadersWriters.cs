/*
 * Pairs of conversion delegates that turn strings, ints and Guids into strings and back, using the
 * invariant culture so the text is the same on every locale.
 */
using System;
using System.ComponentModel;
using System.Globalization;

namespace GarbeNix.UI.Extensibility.Reporting
{
    internal static class KeyValueQueryStoreReaders
    {
        public static Func<string, string> String
        {
            get { return x => x; }
        }

        public static Func<string, int> Int32
        {
            // Throws FormatException on text that is not an integer; no fallback value is used.
            get { return x => int.Parse(x, CultureInfo.InvariantCulture); }
        }

        public static Func<string, Guid> Guid
        {
            get { return x => System.Guid.Parse(x); }
        }
    }

    [Localizable(false)]
    internal static class KeyValueQueryStoreWriters
    {
        public static Func<string, string> String
        {
            get
            {
                return x => x;
            }
        }

        public static Func<int, string> Int32
        {
            get { return x => x.ToString("G", CultureInfo.InvariantCulture); }
        }

        public static Func<Guid, string> Guid
        {
            // Format "D" gives the hyphenated 36-character form, which the Guid reader parses
            // back.
            get { return x => x.ToString("D", CultureInfo.InvariantCulture); }
        }
    }
}
