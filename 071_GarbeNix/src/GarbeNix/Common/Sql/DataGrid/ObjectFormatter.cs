/*
 * Converts single cell values between typed objects and display text. GetFormattedString picks a
 * branch by the value's runtime type and applies the matching format from
 * CacheableRowItemProperties. It uses the SQL type name only to tell date and time columns apart,
 * and the preview flag only to cap long binary and string values. GetFormattedObject goes the
 * other way, parsing text into the CLR type it is given while honouring the date and binary
 * settings. Both methods test types in a fixed order and return from the first match.
 */
namespace GarbeNix.Common.Sql.DataGrid
{
    using Microsoft.SqlServer.Types;
    using GarbeNix.Common.Sql.DataGrid.Formatting;
    using GarbeNix.Common.Sql.DataGrid.Formatting.DataFormats;
    using GarbeNix.Common.Sql.Helper;
    using System;
    using System.Collections.Generic;
    using System.Data.SqlTypes;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.Text;

    public static class ObjectFormatter
    {
        /// <summary>
        /// Returns null for a missing value; otherwise it parses value.ToString() into dataType. A
        /// dataType not handled below comes back as the text unchanged.
        /// </summary>
        [SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "Round tripping not needed")]
        public static object GetFormattedObject(object value, CacheableRowItemProperties formattingInfo, Type dataType)
        {
            if (formattingInfo == null)
            {
                throw new ArgumentNullException("formattingInfo");
            }

            // Only the exact, case-sensitive string "NULL" counts as null. "null", or a non-string
            // whose text reads NULL, goes on to be parsed.
            if ((value == null) || string.Equals(value as string, "NULL", StringComparison.Ordinal))
            {
                return null;
            }

            // Every branch below works from this text, so a value already of the target type is
            // turned into text and parsed again.
            string inputValue = value.ToString();

            if (dataType == typeof(DateTime))
            {
                switch (formattingInfo.DateTimeFormat)
                {
                    // These localized settings parse loosely with the current culture rather than
                    // matching the exact pattern the value was shown in.
                    case DataFormatDateTime.Full:
                    case DataFormatDateTime.Abbreviated:
                    case DataFormatDateTime.ShortDateLongTime:
                    case DataFormatDateTime.ShortDateShortTime:
                        return DateTime.Parse(inputValue, CultureInfo.CurrentCulture);
                    case DataFormatDateTime.Iso:
                        // Iso expects compact dates in the yyyyMMdd form, optionally followed by a
                        // time. FFFFFFF accepts zero to seven fraction digits, and a time-only
                        // input takes today's date.
                        return DateTime.ParseExact(
                            inputValue,
                            new[] { "yyyyMMdd HH:mm:ss.FFFFFFF", "yyyyMMdd HH:mm:ss", "yyyyMMdd", "HH:mm:ss.FFFFFFF", "HH:mm:ss" },
                            CultureInfo.CurrentCulture,
                            DateTimeStyles.None);
                    default:
                        // Every other setting expects slash-separated dates. The null provider
                        // means the current culture is used.
                        return DateTime.ParseExact(
                            inputValue,
                            new[] { "yyyy/MM/dd HH:mm:ss.FFFFFFF", "yyyy/MM/dd HH:mm:ss", "yyyy/MM/dd", "HH:mm:ss.FFFFFFF", "HH:mm:ss" },
                            null,
                            DateTimeStyles.None);
                }
            }

            if (dataType == typeof(byte[]))
            {
                DataFormatBinary binaryFormat = formattingInfo.BinaryFormat;
                switch (binaryFormat)
                {
                    case DataFormatBinary.Hexadecimal:
                        // Input must start with 0x or 0X. Text shorter than two characters makes
                        // Substring throw ArgumentOutOfRangeException instead.
                        if (inputValue.Substring(0, 2).ToLowerInvariant() != "0x")
                        {
                            throw new InvalidDataException("Data format is invalid for byte stream.");
                        }

                        string tempValue;
                        // An odd total length means an odd number of hex digits, so a 0 is put in
                        // front: "0xABC" becomes "0ABC", which gives the bytes 0A and BC.
                        if ((inputValue.Length % 2) == 1)
                        {
                            tempValue = "0" + inputValue.Substring(2);
                        }
                        else
                        {
                            tempValue = inputValue.Substring(2);
                        }

                        // A bare "0x" yields an empty array. A digit that is not hex makes
                        // byte.Parse throw FormatException.
                        byte[] outputData = new byte[tempValue.Length / 2];
                        for (int i = 0; i < tempValue.Length / 2; i++)
                        {
                            outputData[i] = byte.Parse(tempValue.Substring(i * 2, 2), NumberStyles.HexNumber, CultureInfo.CurrentCulture);
                        }

                        return outputData;
                    default:
                        // Only the hexadecimal setting can be parsed back; every other binary
                        // format throws.
                        throw new InvalidOperationException("Cannot edit a binary stream in classic mode.");
                }
            }

            if (dataType == typeof(bool))
            {
                // The match is case-insensitive: "1", "true" and "t" give true. Any other text,
                // such as "yes", gives false without throwing.
                string tempValue = inputValue.ToLowerInvariant();
                if (tempValue == "1" || tempValue == "true" || tempValue == "t")
                {
                    return true;
                }

                return false;
            }

            if (dataType == typeof(byte))
            {
                // Integer and floating types parse with the current culture, so group and decimal
                // separators follow it. Bad or out-of-range text throws from Parse.
                return byte.Parse(inputValue, CultureInfo.CurrentCulture);
            }

            if (dataType == typeof(short))
            {
                return short.Parse(inputValue, CultureInfo.CurrentCulture);
            }

            if (dataType == typeof(int))
            {
                return int.Parse(inputValue, CultureInfo.CurrentCulture);
            }

            if (dataType == typeof(long))
            {
                return long.Parse(inputValue, CultureInfo.CurrentCulture);
            }

            if (dataType == typeof(decimal))
            {
                return decimal.Parse(inputValue, CultureInfo.CurrentCulture);
            }

            if (dataType == typeof(float))
            {
                return float.Parse(inputValue, CultureInfo.CurrentCulture);
            }

            if (dataType == typeof(double))
            {
                return double.Parse(inputValue, CultureInfo.CurrentCulture);
            }

            if (dataType == typeof(Guid))
            {
                // The Guid constructor accepts braced and unbraced forms and throws
                // FormatException for anything else.
                return new Guid(inputValue);
            }

            if (dataType == typeof(string))
            {
                return inputValue;
            }

            if (dataType == typeof(SqlGeography))
            {
                // The spatial and hierarchy types parse from their text form, wrapped in a
                // SqlString.
                return SqlGeography.Parse(new SqlString(inputValue));
            }

            if (dataType == typeof(SqlGeometry))
            {
                return SqlGeometry.Parse(new SqlString(inputValue));
            }

            if (dataType == typeof(SqlHierarchyId))
            {
                return SqlHierarchyId.Parse(new SqlString(inputValue));
            }

            // Types not listed above, such as DateTimeOffset or TimeSpan, come back as the text
            // itself.
            return inputValue;
        }

        /// <summary>
        /// Null yields an empty string before formattingInfo is checked, while DBNull goes through
        /// NullFormat below. The typeName argument matters only for DateTime values.
        /// </summary>
        public static string GetFormattedString(object value, CacheableRowItemProperties formattingInfo, string typeName, bool forPreview)
        {
            if (value == null)
            {
                return string.Empty;
            }

            if (formattingInfo == null)
            {
                throw new ArgumentNullException("formattingInfo");
            }

            if (value is DateTime)
            {
                DateTime dateTimeValue = (DateTime)value;

                // Date columns show no time part. Full and Abbreviated both use the long date
                // pattern "D".
                if (string.Equals(typeName, "date", StringComparison.OrdinalIgnoreCase))
                {
                    switch (formattingInfo.DateTimeFormat)
                    {
                        case DataFormatDateTime.Full:
                        case DataFormatDateTime.Abbreviated:
                            return dateTimeValue.ToString("D", CultureInfo.CurrentCulture);
                        case DataFormatDateTime.Iso:
                            return DateTimeFormatter.GetIsoDateString(dateTimeValue);
                        case DataFormatDateTime.ShortDateLongTime:
                        case DataFormatDateTime.ShortDateShortTime:
                            return dateTimeValue.ToString("d", CultureInfo.CurrentCulture);
                        default:
                            return DateTimeFormatter.GetCompletionDateString(dateTimeValue);
                    }
                }

                if (string.Equals(typeName, "time", StringComparison.OrdinalIgnoreCase))
                {
                    // Time columns ignore DateTimeFormat and always show five fraction digits, as
                    // in 13:05:09.12345, with ':' following the culture's time separator.
                    return dateTimeValue.ToString("HH:mm:ss.fffff", CultureInfo.CurrentCulture);
                }

                // For datetime values, "R" is a fixed RFC1123 pattern, "F" is full long date and
                // time, "G" is short date with long time, and "g" is short date with short time.
                switch (formattingInfo.DateTimeFormat)
                {
                    case DataFormatDateTime.Abbreviated:
                        return dateTimeValue.ToString("R", CultureInfo.CurrentCulture);
                    case DataFormatDateTime.Full:
                        return dateTimeValue.ToString("F", CultureInfo.CurrentCulture);
                    case DataFormatDateTime.Iso:
                        return DateTimeFormatter.GetIsoTimeString(dateTimeValue);
                    case DataFormatDateTime.ShortDateLongTime:
                        return dateTimeValue.ToString("G", CultureInfo.CurrentCulture);
                    case DataFormatDateTime.ShortDateShortTime:
                        return dateTimeValue.ToString("g", CultureInfo.CurrentCulture);
                    default:
                        return DateTimeFormatter.GetCompletionTimeString(dateTimeValue);
                }
            }

            if (value is DBNull)
            {
                // Blank shows an empty cell; any other setting shows the literal <NULL>.
                DataFormatNull nullFormat = formattingInfo.NullFormat;
                switch (nullFormat)
                {
                    case DataFormatNull.Blank:
                        return string.Empty;
                    default:
                        return "<NULL>";
                }
            }

            byte[] bytesValue = value as byte[];
            if (bytesValue != null)
            {
                DataFormatBinary binaryFormat = formattingInfo.BinaryFormat;
                switch (binaryFormat)
                {
                    case DataFormatBinary.Hexadecimal:
                        // The capacity covers two hex digits per byte, plus the prefix and two
                        // spare characters.
                        var builder = new StringBuilder((bytesValue.Length * 2) + 4);
                        builder.Append("0x");

                        bool hasData = false;

                        // For previews only the first 2048 bytes are shown.
                        int intermediateMax = forPreview ? Math.Min(bytesValue.Length, 2048) : bytesValue.Length;

                        // lastIdx is the last byte inspected, so under the preview cap it is index
                        // 2047 rather than the real end of the array.
                        int lastIdx = intermediateMax - 1;
                        // Leading zero bytes are skipped, and the first nonzero byte prints
                        // without padding: {00, 0A, 05} becomes 0xA05. An empty array skips the
                        // loop and stays 0x.
                        for (int i = 0; i < intermediateMax; i++)
                        {
                            byte elem = bytesValue[i];

                            // Once the first nonzero byte is written, every later byte, zero or
                            // not, is written as two uppercase digits.
                            if (hasData)
                            {
                                // Each nibble maps to 0-9 or A-F: for 0xBC the high nibble 11
                                // gives 'B' and the low nibble 12 gives 'C'.
                                byte hiNibble = (byte)((elem & 0xF0) >> 4);
                                byte loNibble = (byte)(elem & 0x0F);

                                if (hiNibble < 10)
                                {
                                    builder.Append((char)(hiNibble + '0'));
                                }
                                else
                                {
                                    builder.Append((char)(hiNibble + 'A' - 10));
                                }

                                if (loNibble < 10)
                                {
                                    builder.Append((char)(loNibble + '0'));
                                }
                                else
                                {
                                    builder.Append((char)(loNibble + 'A' - 10));
                                }
                            }
                            else if ((elem > 0) || (i == lastIdx))
                            {
                                // This is the first nonzero byte, or the last byte of an all-zero array,
                                // which then shows as 0x0
                                builder.Append(elem.ToString("X", CultureInfo.CurrentCulture));
                                hasData = true;
                            }
                        }

                        return builder.ToString();
                    default:
                        // Any other binary setting shows a placeholder instead of the bytes.
                        return "<Binary>";
                }
            }

            if (value is bool)
            {
                bool boolValue = (bool)value;
                DataFormatBit bitformat = formattingInfo.BitFormat;
                switch (bitformat)
                {
                    case DataFormatBit.OneZero:
                        return boolValue ? "1" : "0";
                    default:
                        // Other settings use bool's own text, True or False.
                        return boolValue.ToString(CultureInfo.CurrentCulture);
                }
            }

            if (value is byte)
            {
                // Bytes ignore IntFormat and never get group separators.
                return ((byte)value).ToString(CultureInfo.CurrentCulture);
            }

            if (value is short)
            {
                short shortValue = (short)value;
                DataFormatInt intformat = formattingInfo.IntFormat;
                switch (intformat)
                {
                    case DataFormatInt.Separated:
                        // Separated uses "N0", which groups digits by the current culture with no
                        // decimals, so 12345 shows as 12,345 in en-US. Otherwise "G0" prints plain
                        // digits.
                        return shortValue.ToString("N0", CultureInfo.CurrentCulture);
                    default:
                        return shortValue.ToString("G0", CultureInfo.CurrentCulture);
                }
            }

            // int and long follow the same Separated-or-plain rule as short.
            if (value is int)
            {
                int intValue = (int)value;
                DataFormatInt intformat = formattingInfo.IntFormat;
                switch (intformat)
                {
                    case DataFormatInt.Separated:
                        return intValue.ToString("N0", CultureInfo.CurrentCulture);
                    default:
                        return intValue.ToString("G0", CultureInfo.CurrentCulture);
                }
            }

            if (value is long)
            {
                long longValue = (long)value;
                DataFormatInt intformat = formattingInfo.IntFormat;
                switch (intformat)
                {
                    case DataFormatInt.Separated:
                        return longValue.ToString("N0", CultureInfo.CurrentCulture);
                    default:
                        return longValue.ToString("G0", CultureInfo.CurrentCulture);
                }
            }

            if (value is decimal)
            {
                decimal decimalValue = (decimal)value;
                var builder = new StringBuilder(32);
                bool fDoEndswithCheck = false;

                switch (formattingInfo.DecimalFormat)
                {
                    case DataFormatDecimal.Normal:
                        // "G20" can switch to exponent notation for very small values, so the
                        // trailing-zero trim only acts when a '.' is present and no exponent is.
                        builder.Append(decimalValue.ToString("G20", CultureInfo.CurrentCulture));
                        fDoEndswithCheck = true;
                        break;
                    case DataFormatDecimal.Separated:
                        // N20 always writes twenty decimals, which the trim below cuts back:
                        // 1234.5 becomes 1,234.50000000000000000000 and then 1,234.5 in en-US.
                        builder.Append(decimalValue.ToString("N20", CultureInfo.CurrentCulture));
                        fDoEndswithCheck = true;
                        break;
                    // Default keeps the decimal's stored scale, so 1.500m shows as 1.500 and is
                    // never trimmed.
                    default:
                        builder.Append(decimalValue.ToString(CultureInfo.CurrentCulture));
                        break;
                }

                if (fDoEndswithCheck)
                {
                    // The '.' test keeps whole numbers from losing real digits: 100 has no '.', so
                    // it stays 100 instead of being cut to 1.
                    if (builder.ToString().Contains(".") && !builder.ToString().Contains("E"))
                    {
                        // Trimming stops one digit after the point, so 3 formatted with N20 ends
                        // as 3.0.
                        while (builder.ToString().EndsWith("0", StringComparison.Ordinal) &&
                            (!builder.ToString().EndsWith(".0", StringComparison.Ordinal)))
                        {
                            builder.Remove(builder.Length - 1, 1);
                        }
                    }
                }

                return builder.ToString();
            }

            if (value is float)
            {
                float floatValue = (float)value;
                var builder = new StringBuilder(32);
                bool fDoEndswithCheck = false;

                // FloatFormat has four cases and no default, so any other value leaves the builder
                // empty and the result is an empty string.
                switch (formattingInfo.FloatFormat)
                {
                    case DataFormatFloat.Default:
                        builder.Append(floatValue.ToString(CultureInfo.CurrentCulture));
                        break;
                    case DataFormatFloat.Normal:
                        builder.Append(floatValue.ToString("G20", CultureInfo.CurrentCulture));
                        fDoEndswithCheck = true;
                        break;
                    case DataFormatFloat.Scientific:
                        // "E" gives six decimals and a three-digit exponent, so 1234.5 shows as
                        // 1.234500E+003 in en-US.
                        builder.Append(floatValue.ToString("E", CultureInfo.CurrentCulture));
                        break;
                    case DataFormatFloat.Separated:
                        builder.Append(floatValue.ToString("N20", CultureInfo.CurrentCulture));
                        fDoEndswithCheck = true;
                        break;
                }

                if (fDoEndswithCheck)
                {
                    // Scientific output is never trimmed. The 'E' test also spares G20 results
                    // that switched to exponent form.
                    if (builder.ToString().Contains(".") && !builder.ToString().Contains("E"))
                    {
                        while (builder.ToString().EndsWith("0", StringComparison.Ordinal) &&
                            (!builder.ToString().EndsWith(".0", StringComparison.Ordinal)))
                        {
                            builder.Remove(builder.Length - 1, 1);
                        }
                    }
                }

                return builder.ToString();
            }

            if (value is double)
            {
                double doubleValue = (double)value;
                var builder = new StringBuilder(32);
                bool fDoEndswithCheck = false;

                // double uses the same FloatFormat setting and trimming as float.
                switch (formattingInfo.FloatFormat)
                {
                    case DataFormatFloat.Default:
                        builder.Append(doubleValue.ToString(CultureInfo.CurrentCulture));
                        break;
                    case DataFormatFloat.Normal:
                        builder.Append(doubleValue.ToString("G20", CultureInfo.CurrentCulture));
                        fDoEndswithCheck = true;
                        break;
                    case DataFormatFloat.Scientific:
                        builder.Append(doubleValue.ToString("E", CultureInfo.CurrentCulture));
                        break;
                    case DataFormatFloat.Separated:
                        builder.Append(doubleValue.ToString("N20", CultureInfo.CurrentCulture));
                        fDoEndswithCheck = true;
                        break;
                }

                if (fDoEndswithCheck)
                {
                    if (builder.ToString().Contains(".") && !builder.ToString().Contains("E"))
                    {
                        while (builder.ToString().EndsWith("0", StringComparison.Ordinal) &&
                            (!builder.ToString().EndsWith(".0", StringComparison.Ordinal)))
                        {
                            builder.Remove(builder.Length - 1, 1);
                        }
                    }
                }

                return builder.ToString();
            }

            if (value is Guid)
            {
                Guid guidValue = (Guid)value;
                // "B" wraps the 32 hex digits, grouped by hyphens, in braces.
                return guidValue.ToString("B");
            }

            string strValue = value as string;
            if (strValue != null)
            {
                // Previews keep at most the first 2048 characters, cut before any trimming.
                if (forPreview)
                {
                    if (strValue.Length > 2048)
                    {
                        strValue = strValue.Substring(0, 2048);
                    }
                }

                if (formattingInfo.TrimTrailingSpaces)
                {
                    // TrimEnd with no arguments drops all trailing whitespace, including tabs and
                    // line breaks, not just spaces.
                    return strValue.TrimEnd();
                }
                else
                {
                    return strValue;
                }
            }

            // Any other type, such as the spatial types, falls back to its own ToString.
            return value.ToString();
        }

        /// <summary>
        /// Formats at full size with no preview caps. GridFormatter formats every cell through this
        /// overload.
        /// </summary>
        public static string GetFormattedString(object value, CacheableRowItemProperties formattingInfo, string typeName)
        {
            return GetFormattedString(value, formattingInfo, typeName, false);
        }
    }
}
