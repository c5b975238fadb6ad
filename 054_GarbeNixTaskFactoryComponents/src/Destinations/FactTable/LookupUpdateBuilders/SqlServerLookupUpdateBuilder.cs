/*
 * Builds T-SQL that resolves dimension lookups inside a temp table. GetNullValidationStatement
 * returns a count query that finds rows whose looked-up columns stayed null.
 * GetLookupUpdateStatement returns an update that left-joins the dimension table and copies its
 * columns into the temp table. Only included dimension columns with a mapping whose InputColumnID
 * matches contribute. The lookup criteria go through ReplaceCriteriaWithColumns before use, and
 * that method runs three passes in fixed order. First between(x, y) is rewritten, then column
 * references are re-aliased to a (temp table) or b (dimension), and last any <@@...> placeholders
 * are filled from the variables dictionary.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.LookupUpdateBuilders
{
    public class SqlServerLookupUpdateBuilder :ILookupUpdateBuilder
    {
        private readonly Dictionary<string, string> _variables;

        public SqlServerLookupUpdateBuilder(Dictionary<string, string> variables)
        {
            _variables = variables;
        }

        /// <summary>
        /// Yields, for example, "select count(*) from T where [K1] is null OR [K2] is null" when
        /// two included columns map to K1 and K2.
        /// </summary>
        public string GetNullValidationStatement(string tempTableName, DimensionLookup lookup, List<ColumnMapping> mappings)
        {
            var columnValidation = new StringBuilder(100);
            bool hasStatement = false;
            if (lookup == null)
            {
                throw new ArgumentException("lookup");
            }

            // Lookups that do not fail the component need no check, so they return empty without
            // looking at any columns.
            if (lookup.LookupFailureAction != DimensionLookup.LookupFailureActionEnum.FailComponent)
            {
                return string.Empty;
            }

            foreach (var column in lookup.DimensionColumns.Where(x => x.Include))
            {
                // Only the first mapping with a matching InputColumnID is used; an included column
                // with no mapping is skipped.
                var mapping = mappings.FirstOrDefault(x => x.InputColumnID == column.ID);
                if (mapping != null)
                {
                    hasStatement = true;
                    if (columnValidation.Length > 0)
                    {
                        columnValidation.Append(" OR ");
                    }

                    columnValidation.AppendFormat("[{0}] is null", mapping.DestinationColumn);
                }

            }

            // Returning empty rather than a query keeps callers from receiving a WHERE clause with
            // nothing after it.
            if (!hasStatement)
            {
                return string.Empty;
            }

            return string.Format("select count(*) from {0} where {1}", tempTableName, columnValidation.ToString());
        }

        public string GetLookupUpdateStatement(string tempTableName, DimensionLookup lookup, List<ColumnMapping> mappings)
        {
            var columnUpdate = new StringBuilder(100);
            bool hasStatement = false;

            foreach (var column in lookup.DimensionColumns.Where(x => x.Include))
            {
                var mapping = mappings.FirstOrDefault(x => x.InputColumnID == column.ID);
                if (mapping != null)
                {
                    hasStatement = true;
                    if (columnUpdate.Length > 0)
                    {
                        columnUpdate.Append(", ");
                    }

                    // Only SetToDefault with a non-empty default wraps the dimension value in
                    // isnull. Every other case copies b's value as is, so unmatched rows get null
                    // from the left join.
                    if (lookup.LookupFailureAction == DimensionLookup.LookupFailureActionEnum.SetToDefault)
                    {
                        if (column.DefaultValue == null || string.IsNullOrEmpty(column.DefaultValue.ToString()))
                        {
                            columnUpdate.AppendFormat("a.[{0}] = b.[{1}]",
                                mapping.DestinationColumn,
                                column.ColumnName);
                        }
                        else
                        {
                            // The default is always emitted as a quoted string literal with
                            // embedded quotes doubled, e.g. default O'B on column Name gives
                            // "isnull(b.[Name], 'O''B')".
                            columnUpdate.AppendFormat("a.[{0}] = isnull(b.[{1}], '{2}')",
                                mapping.DestinationColumn,
                                column.ColumnName,
                                column.DefaultValue.ToString().Replace("'", "''"));
                        }
                    }
                    else
                    {

                        columnUpdate.AppendFormat("a.[{0}] = b.[{1}]",
                            mapping.DestinationColumn,
                            column.ColumnName);
                    }
                }

            }

            if (!hasStatement)
            {
                return string.Empty;
            }

            // The format slots are out of order on purpose: {1} is the set list, {0} the temp
            // table, {2} the dimension table and {3} the rewritten criteria. The left join keeps
            // every temp row even when no dimension row matches.
            return string.Format("update a set {1} from {0} a left join {2} b on {3}",
                tempTableName,
                columnUpdate.ToString(),
                lookup.DimensionTableName,
                ReplaceCriteriaWithColumns(lookup.LookupCriteria));
        }

        /// <summary>
        /// Rewrites between(x, y) into between x and y, turning # delimiters into single quotes;
        /// the lazy groups keep each between on a line as its own match.
        /// </summary>
        internal string FixBetweenStatementInFilterCriteria(string filterCriteria)
        {
            var regEx = new Regex("between\\((.*?),\\s?(.*?)\\)", RegexOptions.IgnoreCase);
            foreach (Match match in regEx.Matches(filterCriteria))
            {
                string initialValue = match.Groups[0].Value;
                string firstDate = match.Groups[1].Value.Replace("#", "'");
                string secondDate = match.Groups[2].Value.Replace("#", "'");

                filterCriteria = filterCriteria.Replace(initialValue,
                    string.Format("between {0} and {1}",
                    firstDate,
                    secondDate));
            }

            return filterCriteria;
        }
        
        /// <summary>
        /// Only the first match is used; the groups at firstIndex and secondIndex fill {0} and {1}
        /// of replacement, and empty is returned when nothing matches.
        /// </summary>
        internal string GetBetweenStatementWithFix(string criteria, Regex regEx, int firstIndex, int secondIndex, string replacement)
        {
            var match = regEx.Match(criteria);
            if (match.Success)
            {
                string fixedFilterCriteria = match.Groups[firstIndex].Value;
                string fixedSelectCriteria = match.Groups[secondIndex].Value;
                return string.Format(replacement, fixedFilterCriteria, fixedSelectCriteria);
            }
            return string.Empty;
        }

        internal string ReplaceCriteriaWithColumns(string lookupCriteria)
        {
            //to accommodate between statements that have # or ' around the string because of
            //the hardcoded surroundings around the expression
            //we will fix it to make the statement work

            lookupCriteria = FixBetweenStatementInFilterCriteria(lookupCriteria);

            //this will grab the table name if there and replace with the outer sourcetable
            var emailRegEx = new Regex(@"'?\[([^\]]+)\].\[([a-zA-Z0-9\-_\s\.\$]+)\]'?", RegexOptions.IgnoreCase);
            // A match such as "[Fact].[CustomerId]", with or without surrounding single quotes,
            // becomes " a.[CustomerId]" with a leading space, pointing at the temp table alias.
            var colMatches = emailRegEx.Matches(lookupCriteria);
            if (colMatches.Count > 0)
            {
                foreach (Match replaceMatch in colMatches)
                {
                    var colName = replaceMatch.Groups[2].Value;
                    lookupCriteria = lookupCriteria.Replace(replaceMatch.Value, string.Format(" a.[{0}]", colName));
                }
            }

            // The (?<!\.) lookbehind skips the a.[...] references made by the previous pass, so
            // only bare [col] followed by an operator is moved to the dimension alias. Example:
            // "[CustomerKey] =  a.[CustomerId]" becomes "b.[CustomerKey] =  a.[CustomerId]".
            var colRegEx = new Regex(@"(?<!\.)\[([a-zA-Z0-9\-_\s\.\$]+)\]\s+(=|<>|LIKE|BETWEEN|NOT BETWEEN|<=|>=|<|>|IS NULL|IS NOT NULL)\s?", RegexOptions.IgnoreCase);
            colMatches = colRegEx.Matches(lookupCriteria);
            var tempColumns = new List<string>();
            if (colMatches.Count > 0)
            {
                foreach (Match colMatch in colMatches)
                {
                    var colValue = colMatch.Groups[1].Value;
                    var operand = colMatch.Groups[2].Value;
                    // String.Replace already rewrites every occurrence of the matched text, so a
                    // repeat of the same text is skipped.
                    if (!tempColumns.Contains(colMatch.Value))
                    {
                        lookupCriteria = lookupCriteria.Replace(colMatch.Value, string.Format("b.[{0}] {1} ", colValue,operand));
                        tempColumns.Add(colMatch.Value);
                    }
                }
            }

            // Variables are substituted last, so the column rewrites never touch text that comes
            // from variable values.
            lookupCriteria = ReplaceVariablesWithValues(lookupCriteria);
             
            return lookupCriteria;
        }

        private string ReplaceVariablesWithValues(string lookupCriteria)
        {
            // Accepts one or two colons between the two name parts, e.g. "<@@User::Region>" looks
            // up key "User::Region".
            var emailRegEx = new Regex(@"<@@([\\$a-zA-Z0-9_]+::?[a-zA-Z0-9_]+)>");
            MatchCollection colMatches = emailRegEx.Matches(lookupCriteria);
            foreach (Match match in colMatches)
            {
                string fullMatch = match.Groups[0].Value;
                string matchValue = match.Groups[1].Value;
                // The dictionary indexer throws KeyNotFoundException for a placeholder with no
                // entry. The value is inserted unquoted, so any quotes must be part of the value
                // itself.
                var val = Convert.ToString(_variables[matchValue]);
                lookupCriteria = lookupCriteria.Replace(fullMatch, val);
            }
            return lookupCriteria;
        }
    }
}
