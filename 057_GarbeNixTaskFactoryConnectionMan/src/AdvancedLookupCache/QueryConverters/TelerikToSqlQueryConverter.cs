/*
 * Rewrites a filter expression whose operators are spelled as Telerik FilterOperator names into
 * SQL text. ConvertToSqlQuery first swaps comparison names for symbols, then rewrites the
 * remaining operators, each of which takes the text after it up to the next ')' as its operand. An
 * operator name with no ')' after it is left in place.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.QueryConverters
{
    public class TelerikToSqlQueryConverter : IQueryConverter
    {
        public string ConvertToSqlQuery(string data)
        {
            // Replace simple operators
            data = ReplaceSimpleOperators(data);

            // REplace complex operator
            data = ReplaceComplexOperators(data);

            return data;
        }

        private string ReplaceSimpleOperators(string data)
        {
            // Longer names go first: IsLessThanOrEqualTo begins with IsLessThan, so the reverse
            // order would leave " < OrEqualTo"; the same holds for IsGreaterThan.
            return data.Replace("IsNotEqualTo", " <> ")
                .Replace("IsEqualTo", " = ")
                .Replace("IsLessThanOrEqualTo", " <= ")
                .Replace("IsLessThan", " < ")
                .Replace("IsGreaterThanOrEqualTo", " >= ")
                .Replace("IsGreaterThan", " > ");
        }

        private string ReplaceComplexOperators(string data)
        {
            // Lazily captures everything after the operator name and one whitespace up to, but not
            // including, the next ')'. Example: "(Name StartsWith ab'c)" becomes "(Name  LIKE
            // 'ab''c%')".
            const string pattern = @"{0}\s(.+?)(?=\))";

            // Every operator name found is rewritten, in this order.
            if (data.Contains("StartsWith"))
            {
                var reg = string.Format(pattern, "StartsWith");
                data = Regex.Replace(data, reg, m => " LIKE '" + EscapeValue(m) + "%'");
            }

            if (data.Contains("EndsWith"))
            {
                var reg = string.Format(pattern, "EndsWith");
                data = Regex.Replace(data, reg, m => " LIKE '%" + EscapeValue(m) + "'");
            }

            if (data.Contains("Contains"))
            {
                var reg = string.Format(pattern, "Contains");
                data = Regex.Replace(data, reg, m => " LIKE '%" + EscapeValue(m) + "%'");
            }

            if (data.Contains("DoesNotContain"))
            {
                var reg = string.Format(pattern, "DoesNotContain");
                data = Regex.Replace(data, reg, m => " NOT LIKE '%" + EscapeValue(m) + "%'");
            }

            if (data.Contains("IsEmpty"))
            {
                var reg = string.Format(pattern, "IsEmpty");
                // The captured operand is dropped; the whole match becomes the fixed comparison.
                data = Regex.Replace(data, reg, " = ''");
            }

            if (data.Contains("IsNotEmpty"))
            {
                var reg = string.Format(pattern, "IsNotEmpty");
                data = Regex.Replace(data, reg, " <> ''");
            }

            if (data.Contains("IsNull"))
            {
                var reg = string.Format(pattern, "IsNull");
                data = Regex.Replace(data, reg, " Is Null");
            }

            if (data.Contains("IsNotNull"))
            {
                var reg = string.Format(pattern, "IsNotNull");
                data = Regex.Replace(data, reg, " Is Not Null");
            }

            if (data.Contains("IsNotContainedIn"))
            {
                var reg = string.Format(pattern, "IsNotContainedIn");
                // List values are inserted as captured, without quoting or escaping.
                data = Regex.Replace(data, reg, m => " NOT IN (" + m.Groups[1].Value + ")");
            }

            if (data.Contains("IsContainedIn"))
            {
                var reg = string.Format(pattern, "IsContainedIn");
                data = Regex.Replace(data, reg, m => " IN (" + m.Groups[1].Value + ")");
            }

            return data;
        }

        private static string EscapeValue(Match match)
        {
            // Doubles single quotes so the value stays inside the SQL string literal it is placed
            // in.
            return match.Groups[1].Value.Replace("'", "''");
        }
    }
}
