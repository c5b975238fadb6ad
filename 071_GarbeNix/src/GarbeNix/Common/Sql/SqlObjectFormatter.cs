using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Text;
using Microsoft.SqlServer.Types;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.Helper;

namespace GarbeNix.Common.Sql
{
    /// <summary>
    /// Utility library for converting runtime objects into a string representation that can be
    /// used directly in T-SQL.
    /// </summary>
    public static class SqlObjectFormatter
    {

        #region Static Methods

        /// <summary>
        /// Converts the specified value into a form suitable for use in
        /// SQL statement.
        /// </summary>
        /// <param name="value">The value to convert to a SQL-safe string.</param>
        /// <param name="typeName">
        /// Contains the name of the SQL type that this must be converted to.
        /// </param>
        /// <returns>
        /// Returns a converted string.
        /// </returns>
        public static string GetFormattedSql(object value, string typeName)
        {
            // Line-break replacement is on by default, so multi-line strings come out split into
            // CHAR(13)/CHAR(10) pieces unless a caller opts out.
            return GetFormattedSql(value, typeName, true);
        }

        /// <summary>
        /// Converts the specified value into a form suitable for use in
        /// SQL statement.
        /// </summary>
        /// <param name="value">The value to convert to a SQL-safe string.</param>
        /// <param name="typeName">
        /// Contains the name of the SQL type that this must be converted to.
        /// </param>
        /// <param name="allowLineBreakReplacementCharacters">True to allow line breaks to be replaced with their ascii encoded equivalents.</param>
        /// <returns>
        /// Returns a converted string.
        /// </returns>
        public static string GetFormattedSql(
            object value,
            [Localizable(false)]
            string typeName,
            bool allowLineBreakReplacementCharacters)
        {
            // Both a CLR null and a database null become the bare keyword NULL, with no quotes,
            // whatever the requested type.
            if (value == null || value is DBNull) return "NULL";

            // The as-cast to a nullable only tests the type; the value itself is unboxed on the
            // next line.
            var dateTime = value as DateTime?;
            if (dateTime != null)
            {
                var dateTimeValue = (DateTime)value;
                // The type name is matched case-insensitively, so "DateTime" and "DATETIME" both
                // pick the shorter ISO form; any other or null type name falls through to the
                // precise form.
                if (string.Equals(typeName, "datetime", StringComparison.OrdinalIgnoreCase)
                   || string.Equals(typeName, "smalldatetime", StringComparison.OrdinalIgnoreCase))
                {
                    return $"'{GarbeNix.Common.Sql.Helper.DateTimeFormatter.GetIsoTimeString(dateTimeValue)}'";
                }

                if (string.Equals(typeName, "date", StringComparison.OrdinalIgnoreCase))
                {
                    return $"'{GarbeNix.Common.Sql.Helper.DateTimeFormatter.GetIsoDateString(dateTimeValue)}'";
                }

				return $"'{GarbeNix.Common.Sql.Helper.DateTimeFormatter.GetIsoTimeStringPrecise(dateTimeValue)}'";
            }

            if (value is DateTimeOffset)
            {
                var offsetValue = (DateTimeOffset)value;
                // The invariant culture keeps the month and day order and separators independent
                // of the machine's regional settings.
                return $"'{offsetValue.ToString("yyyy-MM-dd'T'HH:mm:ss.fffffffzzz", CultureInfo.InvariantCulture)}'";
            }

            if (value is TimeSpan)
            {
                var spanValue = (TimeSpan)value;
                // TimeSpan formats without a culture, as in "1.02:03:04" for one day, two hours,
                // three minutes and four seconds.
                return $"'{spanValue}'";
            }

            var data = value as byte[];
            if (data != null)
            {
                // Binary data is written unquoted as a hex literal, so an empty array gives just
                // "0x".
                return ToHexLiteral(data);
            }

            if (value is bool)
            {
                // T-SQL has no boolean literal, so true and false become the bit values 1 and 0.
                return ((bool) value) ? "1" : "0";
            }

            if (value is byte)
            {
                var byteValue = (byte)value;
                return byteValue.ToString(CultureInfo.InvariantCulture);
            }

            if (value is short)
            {
                var shortValue = (short)value;
                return shortValue.ToString(CultureInfo.InvariantCulture);
            }

            if (value is int)
            {
                var intValue = (int)value;
                return intValue.ToString(CultureInfo.InvariantCulture);
            }

            if (value is long)
            {
                var longValue = (long)value;
                return longValue.ToString(CultureInfo.InvariantCulture);
            }

            if (value is decimal)
            {
                var decimalValue = (decimal)value;
                return decimalValue.ToString(CultureInfo.InvariantCulture);
            }

            if (value is float)
            {
                var floatValue = (float)value;
                // The round-trip format keeps every significant digit, so parsing the literal
                // gives back the same float.
                return floatValue.ToString("R", CultureInfo.InvariantCulture);
            }

            if (value is double)
            {
                var doubleValue = (double)value;
                return doubleValue.ToString("R", CultureInfo.InvariantCulture);
            }

            if (value is Guid)
            {
                // The "B" format wraps the GUID in braces, as in
                // '{00000000-0000-0000-0000-000000000000}' for the empty GUID.
                return $"'{((Guid)value).ToString("B")}'";
            }

            var str = value as string;
            if (str != null)
            {
                // A null type name is treated like an empty one, which gives a plain non-Unicode
                // literal.
                if (typeName is null)
                {
                    typeName = string.Empty;
                }

                // Only a type name starting with NCHAR or NVARCHAR gets the N prefix; NTEXT and
                // other names do not.
                bool isNString = typeName.StartsWith("NCHAR", StringComparison.OrdinalIgnoreCase)
                                 || typeName.StartsWith("NVARCHAR", StringComparison.OrdinalIgnoreCase);

                var quote = isNString ? "N'" : "'";

                var sb = new StringBuilder();

                // Literals over 4000 Unicode or 8000 single-byte characters are cast to the MAX
                // type, so a 9000-character string starts with CONVERT(VARCHAR(MAX), '') + '...'.
                if (str.Length > (isNString ? 4000 : 8000))
                {
                    sb.Append("CONVERT(");
                    sb.Append(isNString ? "NVARCHAR(MAX)" : "VARCHAR(MAX)");
                    sb.Append(", '') + ");
                }

                sb.Append(quote);

                // Determine whether we need character encodings, or can store object contents as a simple character 
                // literal string
                if (allowLineBreakReplacementCharacters)
                {
                    for (int i = 0; i < str.Length; i++)
                    {
                        char c = str[i];

                        switch (c)
                        {
                            // on carriage returns, look ahead for a linefeed and handle them together
                            case '\r':
                                // A CRLF pair stays inside the literal as a real line break, while
                                // a lone CR or LF is closed off and spliced in with CHAR().
                                if (i < str.Length - 1 && str[i + 1] == '\n')
                                {
                                    sb.Append(Environment.NewLine);
                                    // The LF of the pair is already handled, so the index skips
                                    // it.
                                    i++; // we appended two characters here, so we need to skip the next one in the index before we continue
                                }
                                else
                                {
                                    // This closes the literal, adds CHAR(13), breaks the line for
                                    // readability and reopens the literal with the same quote
                                    // prefix.
                                    sb.Append("' + CHAR(13) + ").Append(Environment.NewLine).Append(quote);
                                }
                                break;

                            case '\n':
                                sb.Append("' + CHAR(10) + ").Append(Environment.NewLine).Append(quote);
                                break;

                            default:
                                // Escape single quotes to avoid terminating the string in SQL prematurely
                                if (c == '\'')
                                {
                                    sb.Append("''");
                                }
                                else
                                {
                                    sb.Append(c);
                                }
                                break;
                        }
                    }
                }
                else
                {
                    sb.Append(str.EscapeSqlQuotes());
                }

                // The closing quote is a plain apostrophe even for N'-prefixed literals, since the
                // N belongs only to the opening quote.
                sb.Append("'");

                return sb.ToString();
            }

            if (value is SqlGeography || value is SqlGeometry || value is SqlHierarchyId)
            {
                // Spatial and hierarchy values are written as their quoted text form, with
                // embedded quotes doubled.
                return $"'{value.ToString().EscapeSqlQuotes()}'";
            }

            // Any other type is written as its ToString result with no quoting or escaping.
            return value.ToString();
        }

        /// <summary>
        /// Converts a sequence of bytes into a T-SQL hexadecimal literal.
        /// </summary>
        /// <param name="bytes">The bytes to convert.</param>
        /// <returns>The hexadecimal literal, starting with 0x.</returns>
        private static string ToHexLiteral(IEnumerable<byte> bytes)
        {
            // The 512-character capacity is only an initial size; longer arrays let the builder
            // grow, at two hex characters per byte.
            var sb = new StringBuilder(512);
            sb.Append("0x");
            foreach (var b in bytes)
            {
                sb.Append(b.ToString("X2", CultureInfo.InvariantCulture));
            }
            return sb.ToString();
        }

        #endregion
    }
}
