using System;

namespace GarbeNix.Common.Helper
{
    public static class DelimitedFieldExtensions
    {
        /// <summary>
        /// Returns the value as one field of a delimited line: a value holding the delimiter, a
        /// double quote or a line break is put in double quotes, with its double quotes doubled.
        /// Null gives an empty field.
        /// </summary>
        public static string ToDelimitedField(this string value, char delimiter)
        {
            if (string.IsNullOrEmpty(value))
            {
                return string.Empty;
            }

            if (value.IndexOf(delimiter) < 0 && value.IndexOfAny(new[] { '"', '\r', '\n' }) < 0)
            {
                return value;
            }

            return "\"" + value.Replace("\"", "\"\"") + "\"";
        }
    }
}
