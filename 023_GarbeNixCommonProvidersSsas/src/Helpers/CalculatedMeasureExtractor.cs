/*
 * Finds calculated measures in an MDX script and attaches them to the given object as one child
 * collection. A regex locates each CREATE MEMBER on Measures or CREATE statement, and the forward
 * scanner reads the text after that match. The scanner splits the text at top-level commas and
 * stops at the first top-level semicolon. The first piece becomes the measure expression, and the
 * later pieces are checked for quoted properties. Descriptions come from a CalculationProperties
 * lookup on the same object.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;

namespace GarbeNix.Common.Providers.Ssas.Helpers
{
    public static class CalculatedMeasureExtractor
    {
        public static void ExtractCalculatedMeasuresViaRegex(ICarbonObject carbonObject, string mdxScript)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            if (string.IsNullOrEmpty(mdxScript))
            {
                throw new ArgumentNullException("mdxScript");
            }

            // Because the group value can carry trailing whitespace, it is trimmed later. In
            // "CREATE MEMBER CURRENTCUBE.[Measures].[Profit] AS ..." the greedy group captures
            // "[Profit] ", which trims to "[Profit]". Without Singleline, "." stops at line
            // breaks.
            var regex = new Regex(@"(\bCREATE\s*MEMBER\s*.*\[?measures\]?[\n\r]*\.[\n\r]*(?<CalcMeasure>\[?.*\]?)\s*as\b|\bCREATE\s*((?<CalcMeasure>\[.*\])|(?<CalcMeasure>[^\s]*))\s*\=)", RegexOptions.IgnoreCase | RegexOptions.Compiled);
            // Matches NAME = "value" or NAME = 'value' only when the closing quote is the last
            // character. Empty quotes and unquoted values such as VISIBLE = 1 fail and are
            // skipped.
            var propertyRegex = new Regex(@"\b(?<Name>[^=\s]+)\s*=\s*(?:\""(?<Value>.+)\""$|\'(?<Value>.+)\'$)", RegexOptions.Compiled);

            MatchCollection matches = regex.Matches(mdxScript);
            // The script is only read through this builder, so every match's scan works on the
            // same unchanged text.
            var builder = new StringBuilder(mdxScript);

            var measureCollection = new CarbonFramework.CarbonObject("CalculatedMeasures", "Carbon.Virtual.Microsoft.AnalysisServices.CalculatedMeasureCollection");

            foreach (Match match in matches)
            {
                string measureName = match.Groups["CalcMeasure"].Captures.OfType<Capture>().FirstOrDefault()?.Value.Trim(new[] { ' ', '\r', '\n' });

                if (!string.IsNullOrEmpty(measureName))
                {
                    string measureUniqueName = "[Measures]." + measureName;

                    // The scan starts right after the matched "AS" or "=". ToList drains the lazy
                    // iterator once. For "AS [Measures].[Sales] - [Measures].[Cost], FORMAT_STRING
                    // = \"#,0\", VISIBLE = 1;" it yields three pieces, and the comma inside "#,0"
                    // does not split.
                    var members = ScanForwardToEndOfMemberExpression(builder, match.Index + match.Length).ToList();

                    if (members.Count > 0)
                    {
                        string expression = members[0].Trim();

                        if (!string.IsNullOrWhiteSpace(expression))
                        {
                            string measureCaption = measureName.UndelimitSqlIdentifier();
                            string measureGroupName = string.Empty;
                            string measureDisplayFolder = string.Empty;
                            string defaultFormatString = string.Empty;

                            foreach (string member in members.Skip(1))
                            {
                                // Line breaks are removed so a property spread over several lines
                                // still ends with its quote, as the "$" in propertyRegex requires.
                                string item = member.Replace("\r", string.Empty).Replace("\n", string.Empty).Trim();

                                Match propertyMatch = propertyRegex.Match(item);

                                if (propertyMatch.Success)
                                {
                                    string left = propertyMatch.Groups["Name"].Value;
                                    string right = propertyMatch.Groups["Value"].Value;

                                    if (!string.IsNullOrWhiteSpace(right))
                                    {
                                        if (string.Equals(left, "ASSOCIATED_MEASURE_GROUP", StringComparison.OrdinalIgnoreCase))
                                        {
                                            measureGroupName = right;
                                        }
                                        else if (string.Equals(left, "DISPLAY_FOLDER", StringComparison.OrdinalIgnoreCase))
                                        {
                                            measureDisplayFolder = right;
                                        }
                                        else if (string.Equals(left, "FORMAT_STRING", StringComparison.OrdinalIgnoreCase))
                                        {
                                            defaultFormatString = right;
                                        }
                                    }
                                }
                            }

                            // Double quotes in the name are doubled so the name stays inside the
                            // quoted literal of the path query.
                            ICarbonObject calculationProperty = carbonObject.GetObjectByPath("./DefaultMdxScript/CalculationProperties/[@CalculationReference == \"" + measureUniqueName.Replace("\"", "\"\"") + "\"]");
                            string description = string.Empty;
                            if (calculationProperty != null)
                            {
                                // Whatever TryGetString leaves in description, null included,
                                // becomes empty in CreateCalculatedMeasureObject.
                                calculationProperty.Properties.TryGetString("Description", out description);
                            }
                            // The caption is passed twice, so Name and Caption get the same value.
                            measureCollection.Add(CreateCalculatedMeasureObject(measureUniqueName, measureGroupName, measureCaption, description, measureDisplayFolder, expression, defaultFormatString, measureCaption));
                        }
                    }
                }
            }

            // The collection and its Count property are attached only when at least one measure
            // was found.
            if (measureCollection.Count > 0)
            {
                measureCollection.Properties.Set("Count", measureCollection.Count);
                carbonObject.Add(measureCollection);
            }
        }

        /// <summary>
        /// Maps each closing bracket to its opener. PopMatchingOpener is the only caller, and it
        /// only looks up "]", ")" and "}".
        /// </summary>
        private static readonly Dictionary<char, char> Openers = new Dictionary<char, char> {{']', '['}, {')', '('}, {'}', '{'}};

        /// <summary>
        /// Yields comma-separated pieces of one statement, keeping commas that sit inside brackets,
        /// parentheses, braces or quotes. The stack holds the open bracket characters and the open
        /// quote character. Text after the last top-level comma is returned only when a top-level
        /// semicolon ends it. If the input runs out first, that text is dropped.
        /// </summary>
        private static IEnumerable<string> ScanForwardToEndOfMemberExpression(StringBuilder source, int startPosition)
        {
            var reader = new StringBuilderBufferReader(source, startPosition);

            var bracketStack = new Stack<char>();
            var buffer = new StringBuilder();
            while (!reader.IsAtEnd)
            {
                char c = reader.Read();

                switch (c)
                {
                    case '\'':
                        HandleStringCharacter(bracketStack, c, reader, buffer, '\"');
                        break;
                    case '\"':
                        HandleStringCharacter(bracketStack, c, reader, buffer, '\'');
                        break;
                    case '{':
                    case '[':
                    case '(':
                        PushOpener(bracketStack, c);
                        buffer.Append(c);
                        break;
                    case '}':
                    case ']':
                    case ')':
                        PopMatchingOpener(bracketStack, c, reader, buffer);
                        break;
                    case ',':
                        // A top-level comma with an empty buffer is kept as text and does not
                        // start an empty piece.
                        if (bracketStack.Count == 0 && buffer.Length > 0)
                        {
                            yield return buffer.ToString();
                            buffer.Length = 0;
                            continue;
                        }
                        buffer.Append(c);
                        break;
                    case ';':
                        if (bracketStack.Count == 0)
                        {
                            // A semicolon right after a split, or at the very start, ends the scan
                            // without yielding another piece.
                            if (buffer.Length <= 0)
                            {
                                yield break;
                            }
                            yield return buffer.ToString();
                            yield break;
                        }
                        else
                        {
                            buffer.Append(c);
                        }
                        break;
                    default:
                        buffer.Append(c);
                        break;
                }
            }
        }

        /// <summary>
        /// Opens or closes a string for the quote character c. A doubled quote inside an open
        /// string of the same kind is an escape: the second quote is consumed and not copied, so ''
        /// becomes ' in the output. The other quote kind, or any quote inside a bracketed name, is
        /// plain text. For example, in "it's" the apostrophe pushes nothing.
        /// </summary>
        private static void HandleStringCharacter(Stack<char> bracketStack, char c, StringBuilderBufferReader reader, StringBuilder output, char exclusion)
        {
            output.Append(c);
            char peek = bracketStack.Count > 0 ? bracketStack.Peek() : '\0';
            if (peek == c)
            {
                if (reader.Peek() == c)
                {
                    reader.Read();
                }
                else
                {
                    bracketStack.Pop();
                }
            }
            else if (peek != exclusion && peek != '[')
            {
                bracketStack.Push(c);
            }
        }

        private static void PushOpener(Stack<char> bracketStack, char c)
        {
            // Brackets inside an open string are literal and must not be pushed, or a later
            // closing quote would no longer be on top of the stack.
            if (bracketStack.Count == 0 || (bracketStack.Peek() != '\'' && bracketStack.Peek() != '\"'))
            {
                bracketStack.Push(c);
            }
        }

        private static void PopMatchingOpener(Stack<char> bracketStack, char c, StringBuilderBufferReader reader, StringBuilder output)
        {
            output.Append(c);

            // A doubled "]" inside a bracketed name is an escape and closes
            // nothing.
            if (c == ']' && reader.Peek() == c)
            {
                reader.Read();
            }
            else
            {
                // A closer pops only when its own opener is on top. Inside a string the quote is
                // on top, so the closer stays text.
                if (bracketStack.Count > 0 && bracketStack.Peek() == Openers[c])
                {
                    bracketStack.Pop();
                }
            }
        }

        /// <summary>
        /// Builds one measure object typed as a calculated measure. All eight properties are always
        /// set, with null arguments stored as empty strings.
        /// </summary>
        public static CarbonObject CreateCalculatedMeasureObject(string measureUniqueName, string measureGroupName, string measureCaption, string description, string measureDisplayFolder, string expression, string defaultFormatString, string measureName)
        {
            var calculatedMeasure = new CarbonObject(measureUniqueName, @"Carbon.Virtual.Microsoft.AnalysisServices.CalculatedMeasure");
            calculatedMeasure.Properties.Set("AssociatedMeasureGroup", measureGroupName ?? string.Empty);
            calculatedMeasure.Properties.Set("Caption", measureCaption ?? string.Empty);
            calculatedMeasure.Properties.Set("Description", description ?? string.Empty);
            calculatedMeasure.Properties.Set("DisplayFolder", measureDisplayFolder ?? string.Empty);
            calculatedMeasure.Properties.Set("Expression", expression ?? string.Empty);
            calculatedMeasure.Properties.Set("FormatString", defaultFormatString ?? string.Empty);
            calculatedMeasure.Properties.Set("Name", measureName ?? string.Empty);
            calculatedMeasure.Properties.Set("UniqueName", measureUniqueName ?? string.Empty);
            return calculatedMeasure;
        }
    }
}
