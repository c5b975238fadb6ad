/*
 * Turns an Excel date value into text, using either a fixed .NET pattern for a built-in Excel
 * number format id or a .NET pattern rewritten from the cell's custom Excel format code. Format
 * reads an optional locale tag with GetCulture and tries GetFormat first; only if that gives an
 * empty string does it call GetDateFormat. GetDateFormat first runs StripInvalidCharacters, which
 * drops the locale tag, quotes, backslashes and any section after a semicolon. Cultures found by
 * locale id are kept in a static dictionary shared by every call.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace GarbeNix.TaskFactory.Components.Sources.Excel
{
    public static class ExcelDateFormatter
    {
        /// <summary>
        /// Only cultures that were found are stored, so an id with no matching culture is searched
        /// for again on every call.
        /// </summary>
        private static readonly Dictionary<int, CultureInfo> CultureInfos = new Dictionary<int, CultureInfo>();

        public static string Format(int excelFormatCode, DateTime date, string formatCode)
        {
            var culture = GetCulture(formatCode);
            var format = GetFormat(excelFormatCode);

            if (String.IsNullOrEmpty(format))
            {
                format = GetDateFormat(formatCode);
            }

            // An empty pattern falls back to "MM/dd/yyyy", and a missing culture falls back to the
            // invariant culture.
            return date.ToString(String.IsNullOrEmpty(format) ? "MM/dd/yyyy" : format, culture ?? CultureInfo.InvariantCulture);
        }

        private static CultureInfo GetCulture(string formatCode)
        {
            var cultureCode = new Regex("\\[\\$\\-([0-9A-Za-z]+)\\]");
            var match = cultureCode.Match(formatCode);

            if (!match.Success)
            {
                return null;
            }

            var code = match.Groups[1].Value;
            // The tag is read as hex, so "[$-409]" gives 1033. The regex also accepts letters past
            // F, and for those Parse throws a FormatException.
            var localeId = Int32.Parse(code, NumberStyles.HexNumber);

            if (CultureInfos.ContainsKey(localeId))
            {
                return CultureInfos[localeId];
            }

            // Scans every culture for the same LCID; null means no culture has that id.
            var culture = CultureInfo.GetCultures(CultureTypes.AllCultures).FirstOrDefault(x => x.LCID == localeId);

            if (culture == null)
            {
                return null;
            }

            CultureInfos.Add(localeId, culture);

            return culture;
        }

        private static string GetDateFormat(string formatCode)
        {
            // remove the foolishness
            var cleanedFormatCode = StripInvalidCharacters(formatCode);

            // .NET format values are case sensitive, so let's match on a case insensitive patch, then fix the output
            // as appropriate

            // http://msdn.microsoft.com/en-us/library/8kb3ddd4(v=vs.110).aspx
            // http://msdn.microsoft.com/en-us/library/az4se3k1(v=vs.110).aspx  --  Custom

            var formats = new Regex(@"(yyyy|yy|mmmmm|mmmm|mmm|mm|m|dddd|ddd|dd|d|hh|h|ss|s)");
            // The matches are taken from the string before any edits. Each replacement below only
            // changes the case of the same characters, so the length stays the same and every
            // match.Index still points at the right place in the edited string.
            var formatMatches = formats.Matches(cleanedFormatCode);
            var index = 0;
            foreach (Match match in formatMatches)
            {
                // special logic to get around minute & month display
                if (match.Value == "mm" || match.Value == "m")
                {
                    // Here m or mm means minutes when the match before it is h or hh, or the match
                    // after it is s or ss. In that case it stays lowercase, so "h:mm:ss" is
                    // unchanged, while "dd/mm/yyyy" becomes "dd/MM/yyyy".
                    if ((index > 0 && (formatMatches[index - 1].Value == "h" || formatMatches[index - 1].Value == "hh"))
                        ||
                        (index < formatMatches.Count - 1 &&
                         (formatMatches[index + 1].Value == "s" || formatMatches[index + 1].Value == "ss")))
                    {
                        index++;
                        continue;
                    }

                    var builder = new StringBuilder(cleanedFormatCode);
                    builder.Remove(match.Index, match.Length);

                    // M - Months
                    // m - Minutes
                    builder.Insert(match.Index, match.Value.ToUpper());
                    cleanedFormatCode = builder.ToString();
                }
                else if (match.Value == "mmm" || match.Value == "mmmm" || match.Value == "mmmmm")
                {
                    var builder = new StringBuilder(cleanedFormatCode);
                    builder.Remove(match.Index, match.Length);

                    // MMM - Sep
                    // MMMM - September
                    builder.Insert(match.Index, match.Value.ToUpper());
                    cleanedFormatCode = builder.ToString();
                }
                else if ((match.Value == "h" || match.Value == "hh") && !cleanedFormatCode.Contains("tt"))
                {
                    var builder = new StringBuilder(cleanedFormatCode);
                    builder.Remove(match.Index, match.Length);

                    // H - 24-hour clock when no AM/PM marker is present
                    builder.Insert(match.Index, match.Value.ToUpper());
                    cleanedFormatCode = builder.ToString();
                }
                index++;
            }

            return cleanedFormatCode;
        }

        private static string StripInvalidCharacters(string formatCode)
        {
            // Only the first section is used; Excel separates sections with semicolons.
            formatCode = formatCode.Split(';')[0];
            var charactersToRemove = new Regex(@"(\[\$\-[0-9A-Za-z]+\])?(.*[^;]);?");
            var characterMatch = charactersToRemove.Match(formatCode);

            if (characterMatch.Success)
            {
                // Group 2 is everything after an optional locale tag. For example, "[$-409]h:mm
                // AM/PM" becomes "h:mm tt".
                return characterMatch.Groups[2].Value.Replace("\"", "").Replace("\\", "").Replace("AM/PM", "tt");
            }

            return formatCode;
        }

        /// <summary>
        /// Only ids 14 to 22 have patterns. Any other id returns an empty string, which makes
        /// Format parse the custom format code instead.
        /// </summary>
        public static string GetFormat(int excelFormatCode)
        {
            switch (excelFormatCode)
            {
                case 14:
                    return "M/d/yyyy";
                case 15:
                    return "d-MMM-yy";
                case 16:
                    return "d-MMM";
                case 17:
                    return "MMM-yy";
                case 18:
                    return "h:mm tt";
                case 19:
                    return "h:mm:ss tt";
                case 20:
                    return "H:mm";
                case 21:
                    return "H:mm:ss";
                case 22:
                    return "M/d/yyyy H:mm";
            }

            return "";
        }
    }
}
