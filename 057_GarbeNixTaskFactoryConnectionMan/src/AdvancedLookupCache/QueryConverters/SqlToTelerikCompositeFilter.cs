/*
 * Parses the WHERE clause of a SQL statement into a Telerik CompositeFilterDescriptorCollection.
 * ConvertSqlToFilter first turns #...# dates into quoted strings and between(x, y) calls into
 * "between x and y", then feeds the text to the SqlParser Scanner and walks its tokens. Tokens
 * before WHERE are skipped; after it, a column identifier, a comparison, LIKE, IN, NOT or BETWEEN
 * token and one or more literals build a pending filter that is flushed into a list on AND, OR,
 * ')' or end of input. Parenthesised groups with more than one filter become nested composites,
 * and each BETWEEN becomes an AND composite of >= and <=.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Microsoft.SqlServer.Management.SqlParser.Parser;
using Telerik.Windows.Data;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.QueryConverters
{
    public static class SqlToTelerikCompositeFilter
    {
        /// <summary>
        /// Token codes compared against the value Scanner.GetNext returns; single-character tokens
        /// such as '(' or '=' are compared by their character code in the loop instead.
        /// </summary>
        private const int TokenEof = 128;
        private const int TokenOr = 135;
        private const int TokenAnd = 136;
        private const int TokenNot = 137;
        private const int TokenIdentifier = 171;
        private const int TokenString = 173;
        private const int TokenNationalString = 174;
        private const int TokenInteger = 180;
        private const int TokenBetween = 205;
        private const int TokenReal = 229;
        private const int TokenLessThan = 256;
        private const int TokenLike = 258;
        private const int TokenIn = 265;
        private const int TokenWhere = 306;
        private const int TokenUndefined = 625;

        /// <summary>
        /// Returns the first match formatted with the two chosen groups, or an empty string when
        /// nothing matches; the caller uses it only to learn whether the pattern occurs.
        /// </summary>
        private static string GetBetweenStatementWithFix(string criteria, Regex regEx, int firstIndex, int secondIndex, string replacement)
        {
            Match match = regEx.Match(criteria);
            if (match != null && match.Success)
            {
                string value1 = match.Groups[firstIndex].Value;
                string value2 = match.Groups[secondIndex].Value;
                return string.Format(replacement, value1, value2);
            }
            return string.Empty;
        }

        private static string FixDatesWithPoundSymbols(string sql)
        {
            // Group 0 is the whole token with its pound signs and group 1 the date with its
            // optional time, so the token is swapped for group 1 wrapped in single quotes.
            var regEx = new Regex(@"\#(\d{4}\-\d{2}\-\d{2}(\s\d{2}:\d{2}:\d{2})?)\#", RegexOptions.IgnoreCase);

            var matches = regEx.Matches(sql);
            if(matches != null && matches.Count > 0)
            {
                foreach(Match match in matches)
                {
                    sql = sql.Replace(match.Groups[0].Value, string.Format("'{0}'", match.Groups[1].Value));
                }
            }

            return sql;
        }

        private static string FixBetweenStatementInFilterCriteria(string sql)
        {
            // Three shapes are handled: quoted @parameter names, #date# values with an optional
            // time and am/pm, and plain numbers; the other two arrays line up with these by index.
            var patterns = new[]
                               {
                                   @"between\(\'(@[a-zA-Z0-9-_\s]+)\'\s?,\s?\'(@[a-zA-Z0-9-_\s]+)\'\)",
                                   @"between\(\#(\d{4}-\d{2}-\d{2}(\s\d{2}:\d{2}:\d{2}\s?(am|pm)?)?)\#\s?,\s?\#(\d{4}-\d{2}-\d{2}(\s\d{2}:\d{2}:\d{2}\s?(am|pm)?)?)\#\)",
                                   @"between\(([0-9.]+)\s?,\s?([0-9.]+)\)"
                               };
            // Parameter names lose their quotes, dates are quoted, numbers stay bare; e.g.
            // "between(1, 5)" becomes "between 1 and 5".
            var replacements = new[] { "between {0} and {1}", "between '{0}' and '{1}'", "between {0} and {1}" };
            // Each row names the groups holding the two bounds; the date pattern nests its
            // optional time and am/pm groups, so the second date is group 4.
            var indexes = new [,] {{1, 2}, {1, 4}, {1, 2}};

            for (int i = 0; i <= patterns.Length - 1; i++)
            {
                var regEx = new Regex(patterns[i], RegexOptions.IgnoreCase);
                var betweenStatement = GetBetweenStatementWithFix(sql, regEx, indexes[i, 0], indexes[i, 1], replacements[i]);
                if (!string.IsNullOrEmpty(betweenStatement))
                {
                    // The evaluator runs inside Regex.Replace during this iteration, so the
                    // captured i still points to the current pattern; every match is rewritten,
                    // not only the first.
                    sql = regEx.Replace(sql, m => string.Format(replacements[i], m.Groups[indexes[i, 0]].Value, m.Groups[indexes[i, 1]].Value));
                }
            }

            return sql;
        }

        public static CompositeFilterDescriptorCollection ConvertSqlToFilter(string sql)
        {
            // Both rewrites run before scanning so that dates arrive as quoted strings and BETWEEN
            // in the "x and y" form the token loop handles.
            sql = FixDatesWithPoundSymbols(sql);
            sql = FixBetweenStatementInFilterCriteria(sql);

            var scanner = new Scanner(new ParseOptions());

            scanner.SetSource(sql, 0);
            bool isMatch;
            bool isPossibleKeyword;
            int scannerState = 0;
            int start;
            int end;
            int state;

            var compositeFilterDescriptor = new CompositeFilterDescriptorCollection();
            // And is the top-level default; the first AND or OR found after WHERE replaces it, and
            // later ones do not.
            compositeFilterDescriptor.LogicalOperator = FilterCompositionLogicalOperator.And;

            var list = new List<IFilterDescriptor>();
            var columnName = string.Empty;
            var filterOperator = FilterOperator.IsEqualTo;
            var filterValue = string.Empty;
            bool logicalOperatorSet = false;
            // Holds the latest AND or OR seen outside a BETWEEN and is applied to a parenthesised
            // group when its ')' is reached.
            FilterCompositionLogicalOperator logicalOperator = FilterCompositionLogicalOperator.And;
            bool containsLike = false;
            // Remembers the previous operator token (NOT, BETWEEN, '<', '>', '=') so that
            // two-token operators such as NOT IN, <= or <> can be recognised.
            int filterTokenHit = TokenUndefined;
            bool isBetweenHit = false;
            string firstBetweenDateValue = string.Empty;
            string secondBetweenDateValue = string.Empty;

            bool whereFound = false;

            do
            {
                state = scanner.GetNext(ref scannerState, out start, out end, out isPossibleKeyword, out isMatch);

                // At end of input the pending filter is flushed and the list added; the return
                // after the loop is reached only when the scanner yields a code of zero or less.
                if (state == TokenEof)
                {
                    if (!string.IsNullOrEmpty(columnName))
                    {
                        list.Add(new FilterDescriptor(columnName, filterOperator, filterValue));
                    }

                    compositeFilterDescriptor.AddRange(list);

                    return compositeFilterDescriptor;
                }

                if (whereFound == false)
                {
                    // Everything up to and including WHERE is ignored, so a condition without
                    // WHERE yields an empty collection.
                    whereFound = state == TokenWhere; // Where
                }
                else if (whereFound)
                {
                    // While a BETWEEN is open, the AND joining its bounds must not close the
                    // pending filter, so logical tokens are honoured only outside it.
                    if (isBetweenHit == false)
                    {
                        if (state == TokenAnd || state == TokenOr)
                        {
                            logicalOperator = state == TokenAnd ? FilterCompositionLogicalOperator.And : FilterCompositionLogicalOperator.Or;
                            if (!logicalOperatorSet)
                            {
                                logicalOperatorSet = true;
                                // Example: "WHERE a = 1 OR b = 2 AND c = 3" gives a top-level Or
                                // holding three flat filters.
                                compositeFilterDescriptor.LogicalOperator = logicalOperator;
                            }

                            // columnName and filterValue are cleared below, while filterOperator
                            // is kept until the next comparison token sets it.
                            if (!string.IsNullOrEmpty(columnName))
                            {
                                list.Add(new FilterDescriptor(columnName, filterOperator, filterValue));
                            }
                            columnName = string.Empty;
                            filterValue = string.Empty;

                            filterTokenHit = TokenUndefined;
                            continue;
                        }
                    }

                    // start and end are inclusive offsets into sql, hence the +1; string literals
                    // keep their quotes in word.
                    string word = sql.Substring(start, end - start + 1);

                    if (state == '(') // (
                    {
                        // Filters gathered before a '(' go to the top level, so the list then
                        // holds only the group's own filters.
                        compositeFilterDescriptor.AddRange(list);
                        list.Clear();
                    }
                    else if (state == ')') // )
                    {
                        // Create filter
                        if (!string.IsNullOrEmpty(columnName))
                        {
                            list.Add(new FilterDescriptor(columnName, filterOperator, filterValue));
                        }
                        columnName = string.Empty;
                        filterValue = string.Empty;
                        filterTokenHit = TokenUndefined;
                        // Example: "(a = 1 OR b = 2)" builds a nested Or composite with two
                        // filters, while a group holding one filter, such as the ')' ending "a IN
                        // (1, 2)", adds that filter straight to the top level.
                        if (list.Count > 1)
                        {
                            var descriptor = new CompositeFilterDescriptor();
                            descriptor.LogicalOperator = logicalOperator;
                            descriptor.FilterDescriptors.AddRange(list);
                            list.Clear();
                            compositeFilterDescriptor.Add(descriptor);
                        }
                        else
                        {
                            compositeFilterDescriptor.AddRange(list);
                            list.Clear();
                            continue;
                        }
                    }
                    else if (state == TokenIdentifier) // Column name
                    {
                        columnName = word;
                    }
                    else if (state == TokenLessThan)
                    {
                        filterTokenHit = TokenLessThan;
                    }
                    else if (state == TokenNot)
                    {
                        filterTokenHit = TokenNot;
                    }
                    else if (state == TokenBetween)
                    {
                        filterTokenHit = TokenBetween;
                        isBetweenHit = true;
                    }
                    else if (state == TokenIn)
                    {
                        // NOT before IN gives IsNotContainedIn; filterValue is emptied so the list
                        // literals that follow are joined from scratch.
                        if (filterTokenHit == TokenNot)
                            filterOperator = FilterOperator.IsNotContainedIn;
                        else
                            filterOperator = FilterOperator.IsContainedIn;
                        filterValue = string.Empty;
                    }
                    else if (state == '=')
                    {
                        // '>' or '<' followed by '=' makes >= or <=, and filterTokenHit is reset
                        // so a further '=' starts fresh; a lone '=' stores itself in
                        // filterTokenHit.
                        if (filterTokenHit == '>')
                        {
                            filterOperator = FilterOperator.IsGreaterThanOrEqualTo;
                            filterTokenHit = TokenUndefined;
                        }
                        else if (filterTokenHit == '<')
                        {
                            filterOperator = FilterOperator.IsLessThanOrEqualTo;
                            filterTokenHit = TokenUndefined;
                        }
                        else
                        {
                            filterOperator = FilterOperator.IsEqualTo;
                            filterTokenHit = state;
                        }
                    }
                    else if (state == '>')
                    {
                        if (filterTokenHit == '<')
                        {
                            filterOperator = FilterOperator.IsNotEqualTo;
                            filterTokenHit = TokenUndefined;
                        }
                        else
                        {
                            filterOperator = FilterOperator.IsGreaterThan;
                            filterTokenHit = state;
                        }
                    }
                    else if (state == '<')
                    {
                        filterOperator = FilterOperator.IsLessThan;
                        filterTokenHit = state;
                    }
                    else if (state == TokenLike)
                    {
                        // LIKE sets no operator itself; the next literal decides it from where its
                        // % signs sit.
                        containsLike = true;
                    }
                    else if (state == TokenString || state == TokenNationalString ||
                        state == TokenInteger || state == TokenReal)
                    {
                        if (!string.IsNullOrEmpty(word))
                        {
                            // The first bound is only remembered; the second builds the AND pair
                            // of >= first and <= second on the current column, adds it straight to
                            // the top level and clears the pending state.
                            if (isBetweenHit)
                            {
                                if (string.IsNullOrEmpty(firstBetweenDateValue))
                                {
                                    firstBetweenDateValue = word;
                                }
                                else
                                {
                                    secondBetweenDateValue = word;

                                    var filter = new CompositeFilterDescriptor();
                                    filter.LogicalOperator = FilterCompositionLogicalOperator.And;

                                    var compositeFilterDescriptors = new List<IFilterDescriptor>();
                                    compositeFilterDescriptors.Add(new FilterDescriptor(columnName, FilterOperator.IsGreaterThanOrEqualTo, firstBetweenDateValue));
                                    compositeFilterDescriptors.Add(new FilterDescriptor(columnName, FilterOperator.IsLessThanOrEqualTo, secondBetweenDateValue));

                                    filterTokenHit = TokenUndefined;
                                    filterValue = string.Empty;
                                    columnName = string.Empty;
                                    isBetweenHit = false;
                                    firstBetweenDateValue = string.Empty;
                                    secondBetweenDateValue = string.Empty;

                                    filter.FilterDescriptors.AddRange(compositeFilterDescriptors);
                                    compositeFilterDescriptor.Add(filter);
                                }
                            }

                            if (containsLike)
                            {
                                // Only a pattern with % at both ends honours a preceding NOT; a
                                // leading % alone gives EndsWith, a trailing one StartsWith, and a
                                // literal with neither keeps the previous operator.
                                if ((word.StartsWith("'%") && word.EndsWith("%'")))
                                {
                                    filterOperator = filterTokenHit == TokenNot ? FilterOperator.DoesNotContain : FilterOperator.Contains;
                                }
                                else if (word.StartsWith("'%"))
                                {
                                    filterOperator = FilterOperator.EndsWith;
                                }
                                else if (word.EndsWith("%'"))
                                {
                                    filterOperator = FilterOperator.StartsWith;
                                }

                                // Only a % next to a quote is removed, e.g. the literal '%ab%'
                                // becomes 'ab'; % signs inside the text stay.
                                word = word.Replace("'%", "'").Replace("%'", "'");
                                containsLike = false;
                            }
                            // The literals of an IN list are joined, so the value holds the whole list.
                            filterValue = (filterOperator == FilterOperator.IsContainedIn || filterOperator == FilterOperator.IsNotContainedIn) && !string.IsNullOrEmpty(filterValue) ? filterValue + "," + word : word;
                        }
                    }
                }
            } while (state > 0);

            return compositeFilterDescriptor;
        }
    }
}
