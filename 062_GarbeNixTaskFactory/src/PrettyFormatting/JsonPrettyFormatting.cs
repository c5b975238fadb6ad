/*
 * Pretty-prints JSON-like text in one pass over its characters, adding line breaks and tab
 * indentation around braces, brackets and commas. Line breaks and tabs in the input are stripped
 * first. A depth counter tracks nesting, and two helpers skip spaces to decide whether an array is
 * empty. Text inside double-quoted strings is copied without change.
 */
namespace GarbeNix.TaskFactory.PrettyFormatting
{
    using System;
    using System.Text;

    public class JsonPrettyFormatting : IPrettyFormat
    {
        public string Format(string text)
        {
            // Null or empty input returns an empty string instead of throwing.
            if (string.IsNullOrEmpty(text))
            {
                return string.Empty;
            }

            // Only the platform newline sequence and tabs are removed, so spaces outside strings
            // are kept and copied as they are.
            text = text.Replace(Environment.NewLine, string.Empty).Replace("\t", string.Empty);

            int indentation = 0;
            var builder = new StringBuilder();
            // Appends i tabs, so a zero or negative depth appends nothing.
            Action<StringBuilder, int> addIndentation = (b, i) =>
            {
                for (int j = 0; j < i; j++)
                {
                    b.Append("\t");
                }
            };

            // Walks backwards from index, skipping spaces, and returns the nearest non-space
            // character before it, or null if there is none.
            Func<string, int, char?> getPrevChar = (str, index) =>
            {
                if (string.IsNullOrEmpty(str) || index <= 0)
                {
                    return null;
                }

                char? result = null;
                while (index > 0 && !result.HasValue)
                {
                    result = str[--index];
                    if (result.ToString() == " ")
                    {
                        result = null;
                    }
                }

                return result;
            };

            // Walks forward from the character after index, skipping spaces; the scan stops before
            // the last character of str, and null means no non-space character was found in that
            // range.
            Func<string, int, char?> getNextChar = (str, index) =>
            {
                if (string.IsNullOrEmpty(str) || index >= (str.Length - 1))
                {
                    return null;
                }

                char? result = null;
                index++;
                while (index < (str.Length - 1) && !result.HasValue)
                {
                    result = str[index++];
                    if (result.ToString() == " ")
                    {
                        result = null;
                    }
                }

                return result;
            };


            // These two flags are the only parser state besides the depth, and they keep a comma
            // or brace inside a double-quoted string from changing the layout.
            bool foundBeginQuote = false;
            bool foundBeginApostrophe = false;

            for (var i = 0; i < text.Length; i++)
            {
                char ch = text[i];

                // A backslash inside a double-quoted string is copied together with the character it escapes.
                if (ch == '\\' && foundBeginQuote && i + 1 < text.Length)
                {
                    builder.Append(ch);
                    builder.Append(text[++i]);
                    continue;
                }

                // If we find a double quote and we are not in an apostrophe encapsulated string, than we are either beginning or ending a double quote string.
                if (ch == '"' && !foundBeginApostrophe)
                {
                    foundBeginQuote = !foundBeginQuote;
                }

                // This also handles the same logic as above, even the way we switch the foundBegin value, but it does this for the apostrophe encapsulated strings.
                if (ch == '\'' && !foundBeginQuote)
                {
                    foundBeginApostrophe = !foundBeginApostrophe;
                }

                // The opening quote is appended here because the toggle above has already set the
                // flag; the closing quote clears it and is appended by the final else branch.
                if (foundBeginQuote)
                {
                    builder.Append(ch);
                    continue;
                }

                // The depth rises before the newline so the first member is indented one level
                // deeper, e.g. {"a":1} becomes {, newline, tab, "a":1, newline, }.
                if (ch.ToString() == "{")
                {
                    indentation++;

                    // Then apply formatting for the '{'
                    builder.Append(ch);
                    builder.Append(Environment.NewLine);

                    addIndentation(builder, indentation);

                    continue;
                }


                // The depth drops first so the brace lines up with the line that opened the
                // object.
                if (ch.ToString() == "}")
                {
                    indentation--;

                    // Apply formatting for the closing brace '}'
                    builder.Append(Environment.NewLine);
                    addIndentation(builder, indentation);

                    builder.Append(ch);

                }
                else if (ch.ToString() == ",")
                {
                    // Apply formatting for comma ','
                    builder.Append(ch);
                    builder.Append(Environment.NewLine);

                    addIndentation(builder, indentation);

                }
                else if (ch.ToString() == "[")
                {
                    builder.Append(ch);

                    // If the next character is a space, we want to search to the next character that is not a space.
                    char? nextChar = getNextChar(text, i);
                    if (nextChar.HasValue)
                    {
                        if (nextChar.ToString() != "]")
                        {
                            indentation++;
                            builder.Append(Environment.NewLine);

                            addIndentation(builder, indentation);
                        }
                    }

                }
                else if (ch.ToString() == "]")
                {
                    char? prevChar = getPrevChar(text, i);
                    if (prevChar.HasValue)
                    {
                        if (prevChar.ToString() != "[")
                        {
                            indentation--;
                            builder.Append(Environment.NewLine);
                            addIndentation(builder, indentation);
                        }
                    }

                    builder.Append(ch);

                }
                else
                {
                    builder.Append(ch);
                }

            }

            // Trim removes whitespace left at either end, such as indentation after a trailing
            // comma.
            return builder.ToString().Trim();
        }

    }
}
