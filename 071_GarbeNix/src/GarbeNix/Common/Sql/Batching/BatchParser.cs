/*
 * Splits SQL text into batches at separator lines, strips comments from SQL, and collects the
 * distinct identifiers a script names. ParseBatches reads the text line by line and tracks block
 * comments, line comments, single-quoted strings and double-quoted identifiers, so a separator
 * inside any of them stays part of the text. Comment and quote state carries across lines and
 * batches. Each batch becomes a ParsedBatch holding its start line, its line count and the repeat
 * count read from its closing separator line. The three operations share no state.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Text;
using BatchRunner;
using GarbeNix.Common.Sql.Parsing;

namespace GarbeNix.Common.Sql.Batching
{
    #region BatchParser
    /// <summary>
    ///     Provides functionality for breaking apart a sql statement into a list of parsed batches.
    /// </summary>
    [Localizable(false)]
    public static class BatchParser
    {
        /// <summary>
        ///     Lexically parses a SQL batch into a Dictionary whose Key is the identifier/table name being referenced.
        ///     The Values are always null.
        /// </summary>
        /// <param name="sql">Raw sql code to parse</param>
        /// <param name="containsFullTextReferenceKeyword">Set to true if CONTAINSTABLE or FREETEXTTABLE is referenced.</param>
        /// <returns></returns>
        public static IDictionary<string, object> MinimalTokenize(string sql, out bool containsFullTextReferenceKeyword)
        {
            // Keys are upper-cased, delimiter-stripped identifier text, and values stay null, so
            // only the key set carries information. Every Identifier token is added, whether or
            // not it names a table, and a name seen twice is stored once.
            Dictionary<string, object> tables = new Dictionary<string, object>();

            SqlStringTokenizer tokenizer = new SqlStringTokenizer(sql);
            containsFullTextReferenceKeyword = false;
            SqlToken token;
            // Next returns null at the end of input, which ends the loop; token kinds other than
            // identifiers and reserved words are ignored.
            while ((token = tokenizer.Next()) != null)
            {
                switch (token.Kind)
                {
                    case SqlTokenId.Identifier:
                        // Upper-casing before the lookup collapses names that differ only in case,
                        // such as "orders" and "ORDERS", into one key.
                        string name = token.Value.ToUpperInvariant();
                        name = name.RemoveEnclosingDelimiters();

                        if (!tables.ContainsKey(name))
                        {
                            tables.Add(name, null);
                        }
                        break;
                    case SqlTokenId.ReservedWord:
                        if (token.Value.Equals("CONTAINSTABLE", StringComparison.OrdinalIgnoreCase) ||
                            token.Value.Equals("FREETEXTTABLE", StringComparison.OrdinalIgnoreCase))
                        {
                            containsFullTextReferenceKeyword = true;
                        }
                        break;
                }
            }

            return tables;
        }

        public static IList<ParsedBatch> ParseBatches(string sql, string batchSeparator)
        {
            // With no offset, the returned batches number their lines from 1.
            return ParseBatches(sql, batchSeparator, 0);
        }

        /// <summary>
        ///     Parses a SQL text into a collection of individual batches by analyzing the given batch separator.
        /// </summary>
        /// <param name="sql">SQL text to parse</param>
        /// <param name="batchSeparator">Separation text</param>
        /// <param name="lineNumberOffset">Starting offset of the returned batches, for referencing a larger sql code block.</param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Performance critical, and not overly complex.")]
        public static IList<ParsedBatch> ParseBatches(string sql, string batchSeparator, int lineNumberOffset)
        {
            if (sql == null)
            {
                throw new ArgumentNullException("sql");
            }

            if (batchSeparator == null)
            {
                throw new ArgumentNullException("batchSeparator");
            }

            List<ParsedBatch> ret = new List<ParsedBatch>();

            // Both CRLF and a lone CR become LF before splitting, so each physical line is one
            // array element whatever line ending it used; empty input yields one empty line and no
            // batches.
            string split = sql.Replace("\r\n", "\n");
            split = split.Replace("\r", "\n");
            char[] splitChar = new[] { '\n' };
            string[] lines = split.Split(splitChar);

            string separator = batchSeparator;
            StringBuilder curBatch = new StringBuilder(2048);

            bool inMulti = false; // are we in a multiline comment
            bool inSingle = false; // ...single quoted string?
            bool inDouble = false; // ...double quoted identifier?

            // lineCount is the 1-based number of the current line, batchStart is the first line of
            // the batch being built, and batchLineCount counts lines since the last separator,
            // including the separator line that ends the batch.
            int lineCount = 0;
            int batchStart = 1;
            int batchLineCount = 0;

            // Set by any character other than a space or quote, including text inside comments, so
            // a batch holding only a comment is still returned; a run of blank or space-only lines
            // is dropped.
            bool sqlFound = false;

            int parsedRepetitions;
            foreach (string line in lines)
            {
                lineCount++;
                batchLineCount++;
                bool inLine = false;
                string trimmedLine = line.Trim();
                // A line is a separator only outside comments, strings and quoted identifiers, and
                // only if its trimmed text equals the separator or starts with the separator plus
                // a space, ignoring case: "GO" and "go 3" match, "GOTO" does not.
                if (!inMulti && !inSingle && !inDouble && (line.Trim().Equals(separator, StringComparison.OrdinalIgnoreCase) || line.Trim().StartsWith(separator + " ", StringComparison.OrdinalIgnoreCase)))
                {
                    // A trailing line comment is cut off before the repeat count is read, so "GO 2
                    // -- again" gives count 2 and "GO -- again" leaves nothing to parse.
                    int i = trimmedLine.IndexOf("--", StringComparison.Ordinal);
                    if (i >= 1)
                    {
                        trimmedLine = trimmedLine.Substring(0, i);
                    }

                    // Text after the first space is the repeat count: "GO 5" gives 5, an empty
                    // remainder keeps 1, and text Int32.TryParse rejects, such as "GO x", throws
                    // InvalidExpressionException; zero and negative counts are kept as parsed.
                    int repetitions = 1;
                    i = trimmedLine.IndexOf(' ');
                    if (i > 0)
                    {
                        var count = trimmedLine.Substring(i).Trim();

                        if (!string.IsNullOrEmpty(count))
                        {
                            if (Int32.TryParse(count, out parsedRepetitions))
                            {
                                repetitions = parsedRepetitions;
                            }
                            else
                            {
                                throw new InvalidExpressionException(string.Format(CultureInfo.CurrentCulture, GridResources.BatchParser_InvalidBatchRepeatCount, count));
                            }
                        }
                    }

                    if (sqlFound)
                    {
                        ret.Add(new ParsedBatch(batchStart + lineNumberOffset, curBatch.ToString(), batchLineCount, repetitions));
                    }

                    curBatch.Length = 0;
                    sqlFound = false;
                    // The next batch starts on the line after the separator, and the separator
                    // line's text goes into no batch.
                    batchStart = lineCount + 1;
                    batchLineCount = 0;
                    continue;
                }
                else
                {
                    char last = '\0';
                    foreach (char c in line)
                    {
                        char previous = last;
                        last = c;

                        if (last == '*' && previous == '/' && !inSingle && !inDouble && !inLine)
                        {
                            inMulti = true;
                            curBatch.Append(last);
                            last = '\0';
                            continue;
                        }

                        if (last == '/' && previous == '*' && !inSingle && !inDouble && !inLine)
                        {
                            inMulti = false;
                            curBatch.Append(last);
                            last = '\0';
                            continue;
                        }

                        // Quote characters after "--" do not open a string; the line comment ends
                        // with the line, because inLine is reset for each line.
                        if (last == '-' && previous == '-' && !inSingle && !inDouble && !inMulti)
                        {
                            inLine = true;
                            curBatch.Append(last);
                            continue;
                        }

                        switch (last)
                        {
                            // A doubled quote inside a string toggles the state twice and leaves
                            // it unchanged, so 'It''s' still ends as one string.
                            case '\'':
                                {
                                    if (!inLine && !inMulti && !inDouble)
                                    {
                                        inSingle = !inSingle;
                                    }
                                    curBatch.Append(last);
                                    continue;
                                }
                            case '\"':
                                {
                                    if (!inSingle && !inMulti && !inLine)
                                    {
                                        inDouble = !inDouble;
                                    }
                                    curBatch.Append(last);
                                    continue;
                                }
                            case '\n':
                            case '\r':
                                {
                                    inLine = false;
                                    curBatch.Append(last);
                                    continue;
                                }
                        }

                        if (last != ' ')
                        {
                            sqlFound = true;
                        }

                        curBatch.Append(last);
                    }
                }

                // Every source line ends with Environment.NewLine in the batch text, whatever
                // ending the input used.
                curBatch.Append(Environment.NewLine);
            }

            // Text after the last separator becomes a final batch with repeat count 1; text with
            // no separator at all becomes a single batch.
            if (sqlFound)
            {
                ret.Add(new ParsedBatch(batchStart + lineNumberOffset, curBatch.ToString(), batchLineCount, 1));
            }

            return ret;
        }

        /// <summary>
        ///     Returns a string of sql text stripped of all comments in the provided SQL.
        ///     Lines consisting only of comments are dropped entirely.
        /// </summary>
        /// <param name="sql">SQL text to have comments removed</param>
        /// <returns>A string of SQL text with all comments stripped</returns>
        public static string RemoveSqlComments(string sql)
        {
            if (sql == null)
            {
                throw new ArgumentNullException("sql");
            }

            // Only CR is removed, so CRLF and LF lines split alike, while a lone CR joins the two
            // lines around it.
            string split = sql.Replace("\r", string.Empty);
            char[] splitChar = new[] { '\n' };
            string[] lines = split.Split(splitChar);

            StringBuilder ret = new StringBuilder(split.Length);

            // Unlike ParseBatches, this does not track double-quoted identifiers; only
            // single-quoted strings shield comment markers.
            bool inMulti = false; // are we in a multiline comment
            bool inSingle = false; // ...single quoted string?

            foreach (string line in lines)
            {
                bool inLine = false;
                bool wroteACharacter = false;
                for (int i = 0; i < line.Length; i++)
                {
                    char a = line[i];
                    // b looks one character ahead and is NUL at the end of the line, so a marker
                    // split across two lines is never matched.
                    char b = (i < line.Length - 1) ? line[i + 1] : '\0';
                    if (a == '/' && b == '*' && !inLine && !inSingle)
                    {
                        inMulti = true;
                    }
                    else if (a == '*' && b == '/' && !inLine && !inSingle)
                    {
                        inMulti = false;
                        i++; // ignore two characters
                    }
                    else if (a == '-' && b == '-' && !inMulti && !inSingle)
                    {
                        // Every later character on this line fails the !inLine test, so the rest
                        // of the line is dropped; inLine resets only at the next line.
                        inLine = true;
                    }
                    else if (!inMulti && !inLine)
                    {
                        if (a == '\'')
                        {
                            inSingle = !inSingle;
                        }
                        ret.Append(a);
                        wroteACharacter = true;
                    }
                }

                // A non-empty line that wrote nothing, because it was all comment or lay inside a
                // block comment, is dropped along with its newline; an empty line still gets one.
                if (!wroteACharacter && line.Length > 0)
                {
                    continue;
                }

                if (!inMulti)
                {
                    ret.Append(Environment.NewLine);
                }
            }

            return ret.ToString();
        }
    }
    #endregion
}
