/*
 * Re-indents a JSON string with tabs in a single character-by-character pass that tracks nesting
 * depth. Line breaks and tabs are stripped first. Braces, brackets and commas outside
 * double-quoted strings then decide where a new line and indentation go, while characters inside
 * strings are copied as they are. The text is never parsed or validated, so malformed input still
 * produces output.
 */
using System;
using System.Text;

namespace GarbeNix.TaskFactory.PrettyFormatting
{
    public class JsonPrettyFormatting : IPrettyFormat
    {
        public string Format(string text)
        {
            // Null or empty input returns an empty string rather than null.
            if (String.IsNullOrEmpty(text))
            {
                return String.Empty;
            }

            // Only the exact Environment.NewLine sequence and tab characters are removed,
            // including inside string values. Spaces are kept.
            text = text.Replace(Environment.NewLine, String.Empty).Replace("\t", String.Empty);

            // pos is the current nesting depth, and each level adds one tab.
            int pos = 0;
            var sb = new StringBuilder();
            Action<StringBuilder, int> appendIntent = (sb2, pos2) =>
            {
                for (var i = 0; i < pos2; i++)
                    sb2.Append("\t");
            };

            // Returns the nearest non-space character before index i, or null at the start.
            // Example: for the text [, space, space, ] with i=3, it skips indexes 2 and 1 and
            // returns '['.
            Func<string, int, char?> getPrevChar = (s, i) =>
            {
                if (string.IsNullOrEmpty(s) || i <= 0)
                    return null;
                char? ch = null;
                for (; i > 0 && !ch.HasValue; i--)
                {
                    ch = s[i - 1];
                    if (ch.ToString() == " ") ch = null;
                }
                return ch;
            };

            // Returns the nearest non-space character after index i and never examines the last
            // character of the string. For example, when the whole text is [], it returns null for
            // i=0.
            Func<string, int, char?> getNextChar = (s, i) =>
            {
                if (string.IsNullOrEmpty(s) || i >= s.Length - 1)
                    return null;
                char? ch = null;
                i++;
                while (i < s.Length - 1 && !ch.HasValue)
                {
                    ch = s[i++];
                    if (ch.ToString() == " ") ch = null;
                }
                return ch;
            };

            // True while the scan is inside a double-quoted string.
            bool inDoubleApostrophe = false;
            bool inSingleApostrophe = false;

            for (var i = 0; i < text.Length; i++)
            {
                char ch = text[i];

                // A backslash inside a string is copied together with the character it escapes.
                if (ch == '\\' && inDoubleApostrophe && i + 1 < text.Length)
                {
                    sb.Append(ch);
                    sb.Append(text[++i]);
                    continue;
                }

                // An unescaped double quote always switches string state.
                if (ch == '"')
                {
                    inDoubleApostrophe = !inDoubleApostrophe;
                }

                if (ch == '\'' && inDoubleApostrophe)
                {
                    inSingleApostrophe = !inSingleApostrophe;
                }

                if (inDoubleApostrophe)
                {
                    sb.Append(ch);
                    continue;
                }


                // '{' opens a level: the brace ends its line, and the next line is indented one
                // tab deeper.
                if (ch.ToString() == "{")
                {
                    pos++;

                    sb.Append(ch);
                    sb.Append(Environment.NewLine);
                    appendIntent(sb, pos);
                }
                else if (ch.ToString() == "}")
                {
                    // A closing brace drops a level before its line break, so it sits on its own
                    // line at the parent's depth. Example: {"a":1} becomes {, then a tab-indented
                    // "a":1, then } at column zero.
                    pos--;

                    sb.Append(Environment.NewLine);
                    appendIntent(sb, pos);
                    sb.Append(ch);
                }
                else if (ch.ToString() == ",")
                {
                    // A comma keeps the current depth and starts a new line.
                    sb.Append(ch);
                    sb.Append(Environment.NewLine);
                    appendIntent(sb, pos);
                }
                else if (ch.ToString() == "[")
                {
                    // '[' indents only when a next non-space character exists and is not ']'. This
                    // keeps an empty array such as [] on one line.
                    sb.Append(ch);

                    var next = getNextChar(text, i);
                    if (next.HasValue && next.ToString() != "]")
                    {
                        pos++;

                        sb.Append(Environment.NewLine);
                        appendIntent(sb, pos);
                    }

                }
                else if (ch.ToString() == "]")
                {
                    // Mirrors the '[' rule: depth drops and a line break is added only when the
                    // previous non-space character exists and is not '['.
                    var prev = getPrevChar(text, i);
                    if (prev.HasValue && prev.ToString() != "[")
                    {
                        pos--;

                        sb.Append(Environment.NewLine);
                        appendIntent(sb, pos);
                    }
                    sb.Append(ch);
                }
                else
                {
                    sb.Append(ch);
                }
            }

            // Trim removes leading or trailing whitespace left by the inserted line breaks.
            return sb.ToString().Trim();
        }
    }
}
