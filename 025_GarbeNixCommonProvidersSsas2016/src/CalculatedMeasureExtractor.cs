/*
 * Reads a cube's MDX script and attaches one calculated-measure object to the given carbon object
 * for each CREATE MEMBER or CREATE ... = statement it finds. For each regex match, a character
 * scanner walks forward from the end of the match. It splits the rest of the statement on
 * top-level commas and stops at a top-level semicolon; the first piece is the expression and later
 * pieces are NAME = 'value' properties. A stack of open brackets and open quote characters, passed
 * through the scanner's helper methods, decides which commas and semicolons are nested and so kept
 * as text. A description is taken from a matching calculation-properties entry, and the collection
 * is attached only when at least one measure was built.
 */
namespace GarbeNix.Common.Providers.Ssas2016 {
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;

    using Common.Collections;
    using Common.Helper;
    using Common.Sql;

    using CarbonFramework;

    /// <summary>
    /// This static class is used to extract calculated measures from a Cube's default mdx script.
    /// The script will parse statements of the form "CREATE MEMBER ... AS" and assume that they are
    /// calculated measures.  It also pulls out additional properties, if present.
    /// </summary>
    internal static class CalculatedMeasureExtractor {
        /// <summary>
        /// Extracts the Calculated Measures by Regular Expression parsing.
        /// NOTE - this will fail on combined scripts.
        /// </summary>
        /// <param name="carbonObject">
        /// The carbon Object.
        /// </param>
        /// <param name="mdxScript">
        /// The mdx Script.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// An empty string for the source script.
        /// </exception>
        public static void ExtractCalculatedMeasuresViaRegex(ICarbonObject carbonObject, string mdxScript) {
            // Both checks run before any parsing; an empty script also throws
            // ArgumentNullException, not only a null one.
            if(carbonObject == null) throw new ArgumentNullException("carbonObject");
            if(string.IsNullOrEmpty(mdxScript)) throw new ArgumentNullException("mdxScript");

            const RegexOptions OPTIONS = RegexOptions.Compiled | RegexOptions.IgnoreCase;

            // Both alternatives fill the same CalcMeasure group. For "CREATE MEMBER
            // CURRENTCUBE.[Measures].[Profit] AS" the greedy .* stops at "[Profit] " so that \s*
            // may be empty and "AS" can follow, which is why the capture is trimmed later.
            Regex createRegex = new Regex(@"(\bCREATE\s*MEMBER\s*.*\[?measures\]?[\n\r]*\.[\n\r]*(?<CalcMeasure>\[?.*\]?)\s*as\b" +
                @"|\bCREATE\s*((?<CalcMeasure>\[.*\])|(?<CalcMeasure>[^\s]*))\s*\=)", OPTIONS);

            // The value must run from an opening quote to a quote that ends the string, so for
            // FORMAT_STRING = "#,0" the Value group is #,0. Names are matched case-sensitively
            // here but compared case-insensitively below.
            Regex propertyRegex = new Regex(@"\b(?<Name>[^=\s]+)\s*=\s*(?:\""(?<Value>.+)\""$|\'(?<Value>.+)\'$)", RegexOptions.Compiled);

            MatchCollection matches = createRegex.Matches(mdxScript);
            // The scanner reads from this copy, and match.Index points into the same text because
            // the content is identical.
            StringBuilder sb = new StringBuilder(mdxScript);

            // Built up front and filled inside the loop; it is attached to carbonObject only if it
            // ends up non-empty.
            CarbonObject calcMeasureGroup = new CarbonObject("CalculatedMeasures", "Carbon.Virtual.Microsoft.AnalysisServices.CalculatedMeasureCollection");

            foreach(Match match in matches) {
                // Only the first CalcMeasure capture is used. A match without one gives null
                // through the null-conditional, and that match is then skipped.
                string groupName = match.Groups["CalcMeasure"].Captures.OfType<Capture>().FirstOrDefault()?.Value.Trim(' ', '\r', '\n');

                if(string.IsNullOrEmpty(groupName)) continue;

                // The name keeps its delimiters as captured, so "[Profit]" becomes
                // "[Measures].[Profit]".
                string measureUniqueName = @"[Measures]." + groupName;

                string measureGroupName = string.Empty;

                // Scanning starts just after "AS" or "=". ToList runs the lazy iterator to the end
                // of the statement so the pieces can be indexed.
                List<string> tokens = ScanForwardToEndOfMemberExpression(sb, match.Index + match.Length).ToList();

                if(tokens.Count <= 0) continue;

                // A statement with no expression piece, or only whitespace in it, produces no
                // measure.
                string expression = tokens[0].Trim();

                if(string.IsNullOrWhiteSpace(expression)) continue;

                string measureName = groupName.UndelimitSqlIdentifier();

                string measureDisplayFolder = string.Empty;

                string defaultFormatString = string.Empty;

                // Each piece after the expression is treated as one property. Line breaks are
                // removed because .+ in the value pattern cannot cross a newline, so multi-line
                // values would otherwise not match.
                foreach(string subString in tokens.Skip(1)) {
                    string property = subString.Replace("\r", string.Empty).Replace("\n", string.Empty).Trim();

                    Match propertyMatch = propertyRegex.Match(property);

                    if(!propertyMatch.Success) continue;

                    string name = propertyMatch.Groups["Name"].Value;
                    string value = propertyMatch.Groups["Value"].Value;

                    // A whitespace-only value leaves the earlier value, or the empty default, in
                    // place.
                    if(string.IsNullOrWhiteSpace(value)) continue;

                    // Only these three names are kept and the rest are ignored; if a name appears
                    // twice, the later value wins.
                    if(string.Equals(name, "ASSOCIATED_MEASURE_GROUP", StringComparison.OrdinalIgnoreCase)) {
                        measureGroupName = value;
                    } else if(string.Equals(name, "DISPLAY_FOLDER", StringComparison.OrdinalIgnoreCase)) {
                        measureDisplayFolder = value;
                    } else if(string.Equals(name, "FORMAT_STRING", StringComparison.OrdinalIgnoreCase)) {
                        defaultFormatString = value;
                    }
                }

                // Looks up the calculation-properties entry whose CalculationReference equals the
                // unique name. Double quotes in the name are doubled so they stay inside the
                // quoted literal of the path.
                ICarbonObject calcProp = carbonObject.GetObjectByPath("./DefaultMdxScript/CalculationProperties/[@CalculationReference == \"" +
                                                                      measureUniqueName.Replace("\"", "\"\"") + "\"]");

                string calculatedDescription = string.Empty;

                // When no entry is found, calcProp is null and the description stays empty.
                calcProp?.Properties.TryGetString("Description", out calculatedDescription);

                // The unquoted measure name is passed both as the caption and as the name.
                calcMeasureGroup.Add(CreateCalculatedMeasureObject(measureUniqueName, measureGroupName, measureName, calculatedDescription,
                                                                   measureDisplayFolder, expression, defaultFormatString, measureName));
            }

            // Count records how many measures were collected; an empty result adds nothing to
            // carbonObject.
            if(calcMeasureGroup.Count > 0) {
                calcMeasureGroup.Properties.Set("Count", calcMeasureGroup.Count);

                carbonObject.Add(calcMeasureGroup);
            }
        }

        /// <summary>
        /// Lazily yields the comma-separated pieces of one statement. For " Sum([A], [B]) ,
        /// FORMAT_STRING = "#,0";" the comma inside Sum is nested and the comma inside the quotes
        /// falls within an open string, so it yields " Sum([A], [B]) " and the property text, then
        /// stops at the semicolon. Text still in the buffer when the source ends without a
        /// top-level semicolon is not yielded.
        /// </summary>
        private static IEnumerable<string> ScanForwardToEndOfMemberExpression(StringBuilder source, int startPosition) {
            StringBuilderBufferReader reader = new StringBuilderBufferReader(source, startPosition);

            StringBuilder buffer = new StringBuilder();

            var bracketStack = new Stack<char>();

            while(!reader.IsAtEnd) {

                char c = reader.Read();

                switch(c) {
                case '\'':
                    // The last argument is the other quote kind, so a double quote inside a
                    // single-quoted string is plain text, and the reverse holds at the next case.
                    HandleStringCharacter(bracketStack, c, reader, buffer, '"');
                    break;
                case '"':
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
                case ',':
                    // A comma with an empty buffer is kept as text, so it becomes the start of the
                    // next piece.
                    if(bracketStack.Count == 0 && buffer.Length > 0) {
                        yield return buffer.ToString();

                        buffer.Length = 0;
                    } else buffer.Append(c);
                    break;
                case ';':
                    if(bracketStack.Count == 0) {
                        if(buffer.Length > 0) {
                            yield return buffer.ToString();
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
        /// With the same quote on top of the stack, a doubled quote is an escape and the string
        /// stays open, while a single one closes it. With the other quote or '[' on top, the quote
        /// is plain text; otherwise it opens a string.
        /// </summary>
        private static void HandleStringCharacter(Stack<char> bracketStack, char c, StringBuilderBufferReader reader, StringBuilder output, char exclusion) {
            output.Append(c);

            char check = (bracketStack.Count > 0) ? bracketStack.Peek() : '\0';

            if(check == c) {
                if(reader.Peek() != c) {
                    bracketStack.Pop();
                } else {
                    // The second quote of the pair is read but not appended, so the piece holds
                    // one quote where the script had two.
                    reader.Read();
                }
            } else if(check != exclusion && check != '[') {
                bracketStack.Push(c);
            }
        }

        /// <summary>
        /// Maps each closer to its opener. It is only indexed with one of these three closers, so
        /// the lookup always finds a key.
        /// </summary>
        private static readonly Dictionary<char, char> Openers = new Dictionary<char, char> {{ ']', '[' }, { ')', '(' }, { '}', '{' }};

        private static void PushOpener(Stack<char> bracketStack, char c) {
            // Inside an open string, brackets are kept as text only (the caller still appends
            // them) and are never pushed.
            if(bracketStack.Count != 0 && (bracketStack.Peek() == '"' || bracketStack.Peek() == '\'')) return;

            bracketStack.Push(c);
        }

        private static void PopMatchingOpener(Stack<char> bracketStack, char c, StringBuilderBufferReader reader, StringBuilder output) {
            output.Append(c);

            // A doubled "]]" is an escaped bracket inside an identifier, so both
            // are consumed and the stack is left unchanged. A closer that does not match the top
            // of the stack is kept as text and ignored.
            if(c == ']' && reader.Peek() == c) {
                reader.Read();
            } else if(bracketStack.Count > 0 && bracketStack.Peek() == Openers[c]) {
                bracketStack.Pop();
            }
        }

        /// <summary>
        /// Builds the measure object named by its unique name. Any null argument is stored as an
        /// empty string, so each of the eight properties is always present.
        /// </summary>
        public static CarbonObject CreateCalculatedMeasureObject(string measureUniqueName, string measureGroupName,
                                                                 string measureCaption, string description, string measureDisplayFolder,
                                                                 string expression, string defaultFormatString, string measureName) {
            var result = new CarbonObject(measureUniqueName, "Carbon.Virtual.Microsoft.AnalysisServices.CalculatedMeasure");

            result.Properties.Set("AssociatedMeasureGroup", measureGroupName ?? string.Empty);
            result.Properties.Set("Caption", measureCaption ?? string.Empty);

            result.Properties.Set("Description", description ?? string.Empty);
            result.Properties.Set("DisplayFolder", measureDisplayFolder ?? string.Empty);
            result.Properties.Set("Expression", expression ?? string.Empty);

            result.Properties.Set("FormatString", defaultFormatString ?? string.Empty);
            result.Properties.Set("Name", measureName ?? string.Empty);
            result.Properties.Set("UniqueName", measureUniqueName ?? string.Empty);

            return result;
        }
    }
}
