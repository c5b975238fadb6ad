/*
 * Finds calculated measures in an MDX script and adds them to a carbon object as one
 * CalculatedMeasures collection. A regex locates each CREATE statement and its measure name. A
 * scanner then reads on from the end of that match, splitting at commas outside brackets and
 * strings until a top-level semicolon. The first segment is the expression and later ones are
 * parsed as quoted NAME = value options, while descriptions are looked up from matching
 * calculation properties under the carbon object.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;

namespace GarbeNix.Common.Providers.Ssas2012
{
    internal static class CalculatedMeasureExtractor
    {
        public static void ExtractCalculatedMeasuresViaRegex(ICarbonObject carbonObject, string mdxScript)
        {
            if (carbonObject == null)
                throw new ArgumentNullException("carbonObject");

            if (String.IsNullOrEmpty(mdxScript))
                throw new ArgumentNullException("mdxScript");

            const RegexOptions options = RegexOptions.IgnoreCase | RegexOptions.Compiled;

            // The first alternative matches CREATE MEMBER, anything up to an optionally bracketed
            // measures and a dot, then the name before a whole-word AS. The second matches CREATE,
            // then a bracketed name or a run of non-space characters, then an equals sign. Both
            // fill CalcMeasure, and the .* parts cannot cross a line break.
            Regex calculatedMeasureRegex = new Regex(
                @"(\bCREATE\s*MEMBER\s*" +
                @".*\[?" +
                @"measures" +
                @"\]?" +
                @"[\n\r]*" +
                @"\.[\n\r]*" +
                @"(?<CalcMeasure>\[?.*\]?)" +
                @"\s*as\b|" +
                @"\bCREATE\s*((?<CalcMeasure>\[.*\])|" +
                @"(?<CalcMeasure>[^\s]*))" +
                @"\s*\=)",
                options);

            // The value must be quoted and must end the string, so FORMAT_STRING = "#,0" gives
            // name FORMAT_STRING and value #,0, while VISIBLE = 1 does not match.
            Regex propertyRegex = new Regex("\\b(?<Name>[^=\\s]+)\\s*=\\s*(?:\\\"(?<Value>.+)\\\"$|\\'(?<Value>.+)\\'$)",
                                            RegexOptions.Compiled);

            MatchCollection calculatedMeasureMatches = calculatedMeasureRegex.Matches(mdxScript);

            StringBuilder stringBuilder = new StringBuilder(mdxScript);

            CarbonObject calculatedMeasures = new CarbonObject("CalculatedMeasures", "Carbon.Virtual.Microsoft.AnalysisServices.CalculatedMeasureCollection");

            foreach (Match calculatedMeasureMatch in calculatedMeasureMatches)
            {
                // Takes the first CalcMeasure capture and trims spaces and line breaks; a match
                // without one yields null and is skipped.
                string measureName = calculatedMeasureMatch.Groups["CalcMeasure"].Captures
                    .OfType<Capture>()
                    .FirstOrDefault()
                    ?.Value
                    .Trim(new[] {' ', '\n', '\r'});

                if (String.IsNullOrEmpty(measureName))
                    continue;

                string measureUniqueName = "[Measures]." + measureName;

                // Scanning starts just after AS or =. For  [Sales] - [Cost], FORMAT_STRING =
                // "#,0", VISIBLE = 1; it returns three segments, and the comma inside the quotes
                // does not split.
                List<string> calculatedMeasureExpression = ScanForwardToEndOfMemberExpression(
                    stringBuilder,
                    calculatedMeasureMatch.Index + calculatedMeasureMatch.Length)
                    .ToList();

                // Segments are only returned at a top-level comma or semicolon, so a statement
                // that runs to the end of the script without one yields nothing and the measure is
                // dropped.
                if (calculatedMeasureExpression.Count <= 0)
                    continue;

                string expression = calculatedMeasureExpression[0].Trim();

                if (String.IsNullOrWhiteSpace(expression))
                    continue;

                string measureCaption = measureName.UndelimitSqlIdentifier();

                string measureGroupName = String.Empty,
                    measureDisplayFolder = String.Empty,
                    defaultFormatString = String.Empty;

                // Line breaks are removed so the closing quote sits at the end for the $ anchor.
                // Only three names are kept, compared without case, and a repeated name overwrites
                // the earlier value.
                foreach (string calculatedMeasureProperty in calculatedMeasureExpression.Skip(1))
                {
                    string calculatedMeasurePropertyCleaned = calculatedMeasureProperty
                        .Replace("\r", String.Empty)
                        .Replace("\n", String.Empty)
                        .Trim();

                    Match propertyMatch = propertyRegex.Match(calculatedMeasurePropertyCleaned);

                    if (!propertyMatch.Success) continue;

                    string propertyName = propertyMatch.Groups["Name"].Value;
                    string propertyValue = propertyMatch.Groups["Value"].Value;

                    if (String.IsNullOrWhiteSpace(propertyValue)) continue;

                    if (String.Equals("ASSOCIATED_MEASURE_GROUP", propertyName, StringComparison.OrdinalIgnoreCase))
                    {
                        measureGroupName = propertyValue;
                    }
                    else if (String.Equals("DISPLAY_FOLDER", propertyName, StringComparison.OrdinalIgnoreCase))
                    {
                        measureDisplayFolder = propertyValue;
                    }
                    else if (String.Equals("FORMAT_STRING", propertyName, StringComparison.OrdinalIgnoreCase))
                    {
                        defaultFormatString = propertyValue;
                    }
                }

                // Quotes in the name are doubled to fit inside the quoted path literal; with no
                // matching calculation property the description stays empty.
                ICarbonObject calculationProperty = carbonObject.GetObjectByPath(@"./DefaultMdxScript/CalculationProperties/[@CalculationReference == """ +
                                                                                 measureUniqueName.Replace("\"", "\"\"") + @"""]");

                string description = String.Empty;

                calculationProperty?.Properties.TryGetString("Description", out description);

                // The caption is also passed as the last argument, so Name and Caption get the
                // same value.
                calculatedMeasures.Add(
                    CreateCalculatedMeasureObject(
                        measureUniqueName,
                        measureGroupName,
                        measureCaption,
                        description,
                        measureDisplayFolder,
                        expression,
                        defaultFormatString,
                        measureCaption));
            }

            // With no measures found, the carbon object is left unchanged.
            if (calculatedMeasures.Count > 0)
            {
                calculatedMeasures.Properties.Set("Count", calculatedMeasures.Count);

                carbonObject.Add(calculatedMeasures);
            }
        }

        private static readonly Dictionary<char, char> Openers = new Dictionary<char, char>(){{']','['},{')','('},{'}','{'}}; 

        /// <summary>
        /// Returns segments of source from startPosition, split at commas with an empty stack and
        /// ended by the first such semicolon. The stack holds open brackets and opening quotes.
        /// Delimiters that end a segment and the second of a doubled quote are not copied, and text
        /// left when input runs out is not returned.
        /// </summary>
        private static IEnumerable<string> ScanForwardToEndOfMemberExpression(StringBuilder source, int startPosition)
        {
            const char delimiter = ',';

            var reader = new StringBuilderBufferReader(source, startPosition);

            StringBuilder buffer = new StringBuilder();
            var bracketStack = new Stack<char>();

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
                    case '(':
                    case '[':
                    case '{':
                        PushOpener(bracketStack, c);
                        buffer.Append(c);
                        break;
                    case ')':
                    case ']':
                    case '}':
                        PopMatchingOpener(bracketStack, c, reader, buffer);
                        break;
                    case delimiter:
                        // A comma with an empty buffer is kept as text rather than yielding an
                        // empty segment.
                        if (bracketStack.Count == 0 && buffer.Length > 0)
                        {
                            yield return buffer.ToString();
                            buffer.Length = 0;
                            break;
                        }
                        buffer.Append(c);
                        break;
                    case ';':
                        if (bracketStack.Count == 0)
                        {
                            if (buffer.Length > 0)
                            {
                                yield return buffer.ToString();
                                buffer.Length = 0;
                            }
                            yield break;
                        }
                        buffer.Append(c);
                        break;
                    default:
                        buffer.Append(c);
                        break;
                }
            }
        }

        /// <summary>
        /// A quote matching the stack top closes that string unless the next character repeats it;
        /// the repeated quote is consumed but not appended, and the string stays open. Any other
        /// quote opens a string unless the top is the other quote kind or '[', so an apostrophe in
        /// [Rep's] stays text.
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
                    return;
                }
                bracketStack.Pop();
                return;
            }

            if (peek != exclusion && peek != '[')
            {
                bracketStack.Push(c);
            }
        }

        /// <summary>
        /// Brackets inside a quoted string are appended by the caller but not pushed.
        /// </summary>
        private static void PushOpener(Stack<char> bracketStack, char c)
        {
            if (bracketStack.Count == 0 || (bracketStack.Peek() != '\'' && bracketStack.Peek() != '"'))
            {
                bracketStack.Push(c);
            }
        }

        /// <summary>
        /// A ']' followed by another ']' is an escaped bracket and is copied whole without touching
        /// the stack. Other closers pop only when the top is their own opener, so a closer inside a
        /// string or without an opener is just text.
        /// </summary>
        private static void PopMatchingOpener(Stack<char> bracketStack, char c, StringBuilderBufferReader reader, StringBuilder output)
        {
            output.Append(c);

            if (c == ']' && reader.Peek() == c)
            {
                output.Append(reader.Read());
                return;
            }

            if (bracketStack.Count > 0 && bracketStack.Peek() == Openers[c])
            {
                bracketStack.Pop();
            }
        }

        /// <summary>
        /// Every argument is stored as a string property, with null stored as an empty string.
        /// </summary>
        public static CarbonObject CreateCalculatedMeasureObject(string measureUniqueName, string measureGroupName, string measureCaption, string description, string measureDisplayFolder, string expression, string defaultFormatString, string measureName)
        {
            CarbonObject calculatedMeasure = new CarbonObject(measureUniqueName, "Carbon.Virtual.Microsoft.AnalysisServices.CalculatedMeasure");

            calculatedMeasure.Properties.Set("AssociatedMeasureGroup", measureGroupName ?? String.Empty);
            calculatedMeasure.Properties.Set("Caption", measureCaption ?? String.Empty);
            calculatedMeasure.Properties.Set("Description", description ?? String.Empty);
            calculatedMeasure.Properties.Set("DisplayFolder", measureDisplayFolder ?? String.Empty);
            calculatedMeasure.Properties.Set("Expression", expression ?? String.Empty);
            calculatedMeasure.Properties.Set("FormatString", defaultFormatString ?? String.Empty);
            calculatedMeasure.Properties.Set("Name", measureName ?? String.Empty);
            calculatedMeasure.Properties.Set("UniqueName", measureUniqueName ?? String.Empty);

            return calculatedMeasure;
        }
    }
}
