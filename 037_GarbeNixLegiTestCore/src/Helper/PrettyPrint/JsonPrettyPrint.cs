/*
 * Reindents JSON text in a single character scan, without parsing it. Existing newlines and tabs
 * are stripped first. Outside double-quoted strings, braces, commas and non-empty brackets then
 * emit a newline and one tab per nesting level. The helpers prev and next look past spaces, so
 * empty arrays stay on one line. Malformed input is not rejected; it is rewritten as far as the
 * scan goes.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Text;

namespace GarbeNix.LegiTest.Core.Helper.PrettyPrint
{
    /// <summary>
    /// Class for handling Json formatting needs.
    /// </summary>
    public class JsonPrettyPrint : IPrettyPrint
    {
        #region Constructors

        /// <summary>
        /// Default Json Pretty Print constructor.
        /// </summary>
        public JsonPrettyPrint() {}

        #endregion

        #region IPrettyPrint Members

        /// <summary>
        /// Format the json string to look pretty.
        /// </summary>
        /// <param name="dataToFormat">Json to format.</param>
        /// <returns>Pretty Print version of dataToFormat.</returns>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "External Code, Not Simple Break Out")]
        public string Format(string dataToFormat)
        {
            // Null or empty input yields an empty string rather than an exception.
            if (string.IsNullOrEmpty(dataToFormat))
            {
                return string.Empty;
            }
            // Prior layout is removed so the output indentation depends only on the brackets.
            // Spaces are kept.
            dataToFormat = dataToFormat.Replace(Environment.NewLine, string.Empty).Replace("\t", string.Empty);

            var indentation = 0;
            var sb = new StringBuilder();
            // Writes pos tabs. Zero or a negative count writes none, so an unmatched '}' produces
            // an unindented line rather than an error.
            Action<StringBuilder, int> append = (builder, pos) => { for (var i = 0; i < pos; i++) builder.Append("\t"); };
            // Returns the nearest non-space character before index i, or null at the start.
            // Example: for "[ ]" with i=2, s[1] is a space and is skipped, then s[0] gives '['.
            Func<string, int, char?> prev = (s, i) => {
                if (string.IsNullOrEmpty(s) || i <= 0)
                {
                    return null;
                }
                char? c = null;
                for (; i > 0 && !c.HasValue; i--)
                {
                    c = s[i - 1];
                    if (c.ToString() == " ")
                    {
// ReSharper disable RedundantAssignment
#pragma warning disable 219
                        c = null;
#pragma warning restore 219
// ReSharper restore RedundantAssignment
                    }
                }
                return c;
            };
            // Returns the nearest non-space character after index i, scanning while the index
            // stays below the last position. It returns null when i is already at or past the last
            // character.
            Func<string, int, char?> next = (s, i) => {
                if (string.IsNullOrEmpty(s) || i >= s.Length - 1)
                {
                    return null;
                }
                char ? c = null;
                i++;
                while (i < s.Length - 1 && !c.HasValue)
                {
                    c = s[i++];
                    if (c.ToString() == " ")
                    {
// ReSharper disable RedundantAssignment
#pragma warning disable 219
                        c = null;
#pragma warning restore 219
// ReSharper restore RedundantAssignment
                    }
                }
                return c;
            };

            var quoted = false;
            var inLiteral = false;
            for (var i = 0; i < dataToFormat.Length; i++)
            {
                var c = dataToFormat[i];
                if (c == '"' && !inLiteral)
                {
                    quoted = !quoted;
                }
                // A single quote outside a double-quoted string toggles inLiteral, and while it is
                // set a double quote does not start a string.
                if (c == '\'' && !quoted)
                {
                    inLiteral = !inLiteral;
                }
                // Inside a string every character is copied unchanged, so braces and commas in
                // values add no line breaks. The closing quote reaches the final else branch after
                // quoted flips back.
                if (quoted)
                {
                    sb.Append(c);
                    continue;
                }

                // '{' raises the level before starting its new line. '}' lowers it before its own
                // line, so it lines up with the line that opened the block. Example: {"a":1}
                // becomes "{", a new line with one tab and "a":1, then "}" at column zero.
                if (c.ToString() == "{")
                {
                    indentation++;
                    sb.Append(c);
                    sb.Append(Environment.NewLine);
                    append(sb, indentation);
                }
                else if (c.ToString() == "}")
                {
                    indentation--;
                    sb.Append(Environment.NewLine);
                    append(sb, indentation);
                    sb.Append(c);
                }
                else if (c.ToString() == ",")
                {
                    // A comma ends the line but keeps the current level.
                    sb.Append(c);
                    sb.Append(Environment.NewLine);
                    append(sb, indentation);
                }
                else if (c.ToString() == "[")
                {
                    sb.Append(c);

                    // Only a non-empty array opens a new level, so "[ ]" stays on one line.
                    var after = next(dataToFormat, i);
                    if (after.HasValue)
                    {
                        if (after.ToString() != "]")
                        {
                            indentation++;
                            sb.Append(Environment.NewLine);
                            append(sb, indentation);
                        }
                    }
                }
                else if (c.ToString() == "]")
                {
                    // This mirrors the '[' case, so the level is lowered only where it was raised
                    // and the indentation stays balanced.
                    var before = prev(dataToFormat, i);
                    if (before.HasValue)
                    {
                        if (before.ToString() != "[")
                        {
                            indentation--;
                            sb.Append(Environment.NewLine);
                            append(sb, indentation);
                        }
                    }
                    sb.Append(c);
                }
                else
                {
                    sb.Append(c);
                }
            }

            // Trim drops any leading or trailing whitespace left over from the input or from the
            // tabs that were emitted.
            return sb.ToString().Trim();
        }

        #endregion
    }
}
