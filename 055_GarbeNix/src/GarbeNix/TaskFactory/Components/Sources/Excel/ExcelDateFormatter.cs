/*
 * Turns an Excel date number format into a .NET format string and applies it to a DateTime. Format
 * first asks GetFormat for a fixed pattern by built-in format ID. If there is none, ConvertFormat
 * uses GetFormatPortion to isolate the first section and recases Excel's tokens for .NET.
 * GetCulture reads an optional locale tag and caches resolved cultures in a static dictionary
 * shared by all calls.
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
        /// Keyed by the LCID parsed from the tag; only successful lookups are stored, so an unknown
        /// LCID rescans all cultures on every call.
        /// </summary>
        private static readonly Dictionary<int, CultureInfo> CELTURE_CACHE = new Dictionary<int, System.Globalization.CultureInfo>();

        /// <summary>
        /// Formats the date using the Excel format code.
        /// </summary>
        public static string Format(int excelFormatCode, DateTime date, string formatCode)
        {
            // formatCode must be non-null because it reaches Regex.Match; with no locale tag this
            // is null and the invariant culture is used.
            CultureInfo culture = GetCulture(formatCode);
            string format = GetFormat(excelFormatCode);

            // Built-in IDs win over the custom code; "MM/dd/yyyy" is used only when both give an
            // empty string.
            if (string.IsNullOrEmpty(format))
            {
                format = ConvertFormat(formatCode);
            }

            string excelFormat = string.IsNullOrEmpty(format) ? "MM/dd/yyyy" : format;

            return date.ToString(excelFormat, culture ?? CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Returns the CultureInfo that governs the date format.
        /// </summary>
        private static CultureInfo GetCulture(string formatCode)
        {
            Regex cultureRe = new Regex(@"\[\$\-([0-9A-Za-z]+)\]");
            Match cultureMatch = cultureRe.Match(formatCode);

            if (!cultureMatch.Success)
            {
                return null;
            }

            string cultureHex = cultureMatch.Groups[1].Value;
            // The tag is read as hex, e.g. "[$-409]" gives 0x409 = 1033; letters beyond A-F pass
            // the regex but make int.Parse throw.
            int lcid = int.Parse(cultureHex, NumberStyles.HexNumber);

            if (CELTURE_CACHE.ContainsKey(lcid))
            {
                return CELTURE_CACHE[lcid];
            }

            var culture = CultureInfo.GetCultures(CultureTypes.AllCultures).FirstOrDefault(x => x.LCID == lcid);

            if (culture == null)
            {
                return null;
            }

            CELTURE_CACHE.Add(lcid, culture);

            return culture;
        }

        /// <summary>
        /// Returns a .NET format string from an Excel format code.
        /// </summary>
        private static string ConvertFormat(string formatCode)
        {
            string format = GetFormatPortion(formatCode);

            // Longer tokens come first in the alternation so "yyyy" or "mmmm" match whole rather
            // than as shorter pieces.
            MatchCollection matches = new Regex(@"(yyyy|yy|mmmmm|mmmm|mmm|mm|m|dddd|ddd|dd|d|hh|h|ss|s)").Matches(format);
            int count = 0;

            foreach (Match match in matches)
            {
                // Excel uses m for both month and minute: m or mm right after an h token or right
                // before an s token stays lowercase as minutes, otherwise it becomes month, e.g.
                // "dd/mm/yyyy" gives "dd/MM/yyyy" while "h:mm" keeps mm.
                if (match.Value == "mm" || match.Value == "m")
                {
                    if (count > 0 && (matches[count - 1].Value == "h" || matches[count - 1].Value == "hh") || count < matches.Count - 1 && (matches[count + 1].Value == "s" || matches[count + 1].Value == "ss"))
                    {
                        count++;
                        continue;
                    }

                    // Replacements keep the same length, so later match indices still line up with
                    // the rebuilt string.
                    StringBuilder sb = new StringBuilder(format);
                    sb.Remove(match.Index, match.Length);
                    sb.Insert(match.Index, match.Value.ToUpper());

                    format = sb.ToString();
                }
                else if (match.Value == "mmm" || match.Value == "mmmm" || match.Value == "mmmmm")
                {
                    StringBuilder sb = new StringBuilder(format);
                    sb.Remove(match.Index, match.Length);
                    sb.Insert(match.Index, match.Value.ToUpper());

                    format = sb.ToString();
                }
                else if ((match.Value == "h" || match.Value == "hh") && !format.Contains("tt"))
                {
                    format = format.Remove(match.Index, match.Length).Insert(match.Index, match.Value.ToUpper());
                }

                count++;
            }

            return format;
        }

        /// <summary>
        /// Returns the first Format pattern from the format code.
        /// </summary>
        private static string GetFormatPortion(string formatCode)
        {
            formatCode = formatCode.Split(';')[0];

            Regex re = new Regex(@"(\[\$\-[0-9A-Za-z]+\])?(.*[^;]);?");
            Match match = re.Match(formatCode);

            if (match.Success)
            {
                // Quotes and backslashes mark literals in Excel and are stripped; AM/PM becomes
                // tt, which ConvertFormat checks for.
                return match.Groups[2].Value.Replace(@"""", "").Replace(@"\", "").Replace("AM/PM", "tt");
            }

            return formatCode;
        }

        public static string GetFormat(Int32 excelFormatCode)
        {
            // Built-in IDs 14 to 22 map to fixed patterns; any other ID returns an empty string,
            // so Format falls back to the custom code.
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
