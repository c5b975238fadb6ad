/*
 * Builds T-SQL text for dimension lookups against a staging table, which is aliased a, joined to
 * the dimension table, which is aliased b. The update statement copies each included, mapped
 * dimension column into its destination column through a left join. When a failed lookup must fail
 * the load, a count query finds rows left null. The join condition comes from user-written lookup
 * criteria in three steps: between(x, y) calls are normalized, column references are qualified
 * with a. or b., and <@@...> tokens are replaced with values from the dictionary given to the
 * constructor.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.LookupUpdateBuilders
{
    public class SqlServerLookupUpdateBuilder : ILookupUpdateBuilder
    {
        /// <summary>
        /// Maps variable names to values for HandleVariables; a token whose name is not a key here
        /// makes the dictionary indexer throw KeyNotFoundException.
        /// </summary>
        private readonly Dictionary<string, string> variables;

        public SqlServerLookupUpdateBuilder(Dictionary<string, string> variables)
        {
            this.variables = variables;
        }

        /// <summary>
        /// Generates the statement that updates the temporary table with the columns looked up
        /// in the dimension table
        /// </summary>
        public string GetLookupUpdateStatement(string tempTableName, DimensionLookup lookup,
                                               List<ColumnMapping> mappings)
        {
            if (lookup == null)
            {
                throw new ArgumentNullException("lookup");
            }

            var updateClause = new StringBuilder(100);
            var includedColumns = false;

            // Only dimension columns marked Include that also have a mapping whose InputColumnID
            // equals the column's ID produce an assignment; unmapped ones are silently skipped.
            foreach (var include in lookup.DimensionColumns.Where(c => c.Include))
            {
                var mapping = mappings.FirstOrDefault(c => c.InputColumnID == include.ID);

                if (mapping != null)
                {
                    includedColumns = true;

                    if (updateClause.Length > 0)
                    {
                        updateClause.Append(", ");
                    }

                    if (lookup.LookupFailureAction == DimensionLookup.LookupFailureActionEnum.SetToDefault)
                    {
                        // A null or empty default gives a plain copy, so unmatched rows get NULL
                        // from the left join.
                        if (string.IsNullOrEmpty(include.DefaultValue?.ToString()))
                        {
                            updateClause.AppendFormat("a.[{0}] = b.[{1}]", mapping.DestinationColumn, include.ColumnName);
                        }
                        else
                        {
                            // Single quotes in the default are doubled so it stays one T-SQL
                            // string literal; for example O'Brien becomes 'O''Brien'.
                            updateClause.AppendFormat("a.[{0}] = isnull(b.[{1}], '{2}')", mapping.DestinationColumn,
                                                      include.ColumnName, include.DefaultValue.ToString().Replace("'", "''"));
                        }
                    }
                    else
                    {
                        updateClause.AppendFormat(
                            "a.[{0}] = b.[{1}]", mapping.DestinationColumn, include.ColumnName);
                    }
                }
            }

            // With no included, mapped column there is nothing to set, so callers get an empty
            // string instead of an update with an empty SET list.
            if (!includedColumns)
            {
                return string.Empty;
            }

            // The left join keeps every staging row, so rows with no dimension match are still
            // updated, to NULL or to the default.
            string updateStatement = string.Format(
                CultureInfo.InvariantCulture,
                "update a set {1} from {0} a left join {2} b on {3}",
                tempTableName,
                updateClause,
                lookup.DimensionTableName,
                BuildJoinCriteria(lookup.LookupCriteria));

            return updateStatement;
        }

        /// <summary>
        /// Generates the lookup update statement required to validate a "(NULL)" value in required
        /// lookup column
        /// </summary>
        public string GetNullValidationStatement(string tempTableName, DimensionLookup lookup,
                                                 List<ColumnMapping> mappings)
        {
            if (lookup == null)
            {
                throw new ArgumentNullException("lookup");
            }

            var whereClause = new StringBuilder(100);
            var includedColumns = false;

            //We don't need to validate NULLs when we are setting default because we already have default for those columns... so return empty string
            if (lookup.LookupFailureAction != DimensionLookup.LookupFailureActionEnum.Fail)
            {
                return string.Empty;
            }

            foreach (var include in lookup.DimensionColumns.Where(c => c.Include))
            {
                var mapping = mappings.FirstOrDefault(c => c.InputColumnID == include.ID);

                if (mapping != null)
                {
                    includedColumns = true;

                    if (whereClause.Length > 0)
                    {
                        whereClause.Append(" OR ");
                    }

                    // Columns are OR-ed, so the count covers every staging row where at least one
                    // looked-up column is still NULL.
                    whereClause.AppendFormat("[{0}] is null", mapping.DestinationColumn);
                }
            }

            if (!includedColumns)
            {
                return string.Empty;
            }

            string updateStatement = string.Format(
                CultureInfo.InvariantCulture,
                "select count(*) from {0} where {1}",
                tempTableName,
                whereClause);

            return updateStatement;
        }

        internal string NormalizeBetweenClauses(string lookupCriteria)
        {

            // The lazy groups keep each between on a line as its own match. For example,
            // between(#2020-01-01#, #2021-01-01#) becomes between '2020-01-01' and '2021-01-01'.
            var regex = new Regex(@"between\((.*?),\s?(.*?)\)", RegexOptions.IgnoreCase);

            foreach(Match m in regex.Matches(lookupCriteria))
            {
                var match = m.Groups[0].Value;
                var endingDate = m.Groups[1].Value.Replace("#", "'");
                var startingDate = m.Groups[2].Value.Replace("#", "'");

                lookupCriteria = lookupCriteria.Replace(match, string.Format(CultureInfo.InvariantCulture, @"between {0} and {1}", endingDate, startingDate));
            }

            return lookupCriteria;
        }


        /// <summary>
        /// Returns an empty string when the regex finds nothing; otherwise the two chosen groups
        /// fill {0} and {1} of replacementPattern.
        /// </summary>
        internal string FormatRegexMatch(string text, Regex regex, int indexGroup1, int indexGroup2, string replacementPattern)
        {
            Match match = regex.Match(text);

            if(match.Success == false)
            {
                return string.Empty;
            }

            var group1 = match.Groups[indexGroup1].Value;
            var group2 = match.Groups[indexGroup2].Value;

            return string.Format(CultureInfo.InvariantCulture, replacementPattern, group1, group2);
        }


        internal string BuildJoinCriteria(string lookupCriteria)
        {
            lookupCriteria = NormalizeBetweenClauses(lookupCriteria);

            // Matches a qualified reference such as [Input].[CustKey], optionally in quotes, and
            // keeps only the column part as a staging-table reference. For example, "[CustomerKey]
            // = [Input].[CustKey]" becomes "[CustomerKey] =  a.[CustKey]".
            var regex = new Regex(@"'?\[([^\]]+)\].\[([a-zA-Z0-9\-_\s\.\$]+)\]'?", RegexOptions.IgnoreCase);
            var matches = regex.Matches(lookupCriteria);
            if (matches.Count > 0)
            {
                foreach (Match match in matches)
                {
                    var colName = match.Groups[2].Value;

                    lookupCriteria = lookupCriteria.Replace(match.Value, string.Format(CultureInfo.InvariantCulture, " a.[{0}]", colName));
                }
            }

            // The bare "[col] op" pattern skips references that follow a dot, so the already
            // rewritten a.[col] references are not caught again.
            var regexForLeftColums = new Regex(@"(?<!\.)\[([a-zA-Z0-9\-_\s\.\$]+)\]\s+(=|<>|LIKE|BETWEEN|NOT BETWEEN|<=|>=|<|>|IS NULL|IS NOT NULL)\s?",
                RegexOptions.IgnoreCase);
            // Continuing the example, "[CustomerKey] = " matches here and becomes "b.[CustomerKey]
            // = ", so the bare column left of an operator is read from the dimension table.
            matches = regexForLeftColums.Matches(lookupCriteria);
            var visitedMatches = new List<string>();

            if (matches.Count > 0)
            {
                foreach (Match match in matches)
                {
                    var colName = match.Groups[1].Value;
                    var predicate = match.Groups[2].Value;

                    // Replace already rewrote every copy of this text, and the rewritten "b.[col]
                    // op " still contains it, so replacing it again would add a second b. prefix.
                    if(!visitedMatches.Contains(match.Value))
                    {
                        lookupCriteria = lookupCriteria.Replace(match.Value, string.Format(CultureInfo.InvariantCulture, "b.[{0}] {1} ", colName, predicate));
                        visitedMatches.Add(match.Value);
                    }
                }
            }

            // Variables are substituted last, so their values are not run through the
            // column-rewriting regexes.
            lookupCriteria = HandleVariables(lookupCriteria);

            return lookupCriteria;
        }

        private string HandleVariables(string lookupCriteria)
        {
            // Accepts tokens such as <@@User::BatchId> or <@@Name:Value>; group 1 is the whole
            // name, colons included, and is used as the dictionary key.
            var regex = new Regex(@"<@@([\\$a-zA-Z0-9_]+::?[a-zA-Z0-9_]+)>");
            var matches = regex.Matches(lookupCriteria);

            foreach (Match match in matches)
            {
                string pattern = match.Groups[0].Value;
                string varName = match.Groups[1].Value;

                var varValue = Convert.ToString(variables[varName], CultureInfo.InvariantCulture);

                // The value is inserted as raw text, with no quoting, so it must already be valid
                // SQL in its place.
                lookupCriteria = lookupCriteria.Replace(pattern, varValue);
            }

            return lookupCriteria;
        }
    }
}
