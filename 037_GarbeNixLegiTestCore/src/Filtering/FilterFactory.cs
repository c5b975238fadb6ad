namespace GarbeNix.LegiTest.Core.Filtering
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;

    using App.Validation;

    using Irony.Parsing;
    using GarbeNix.LegiTest.DataComparison.Comparison;

    /// <summary>
    /// A static factory class for creating filters.
    /// Unlike LegiTest core's main implementation of filters, this implementation also
    /// supports operators other than '=', as well as the additional BETWEEN, LIKE, IN operators,
    /// and numeric and string literals.
    /// </summary>
    public static class FilterFactory
    {
        #region Constants and Fields

        /// <summary>
        /// The filter builders
        /// </summary>
        private static readonly IDictionary<string, Func<ParseTreeNode, Func<IRowDataProvider, bool>>>
            FilterBuilders = new Dictionary<string, Func<ParseTreeNode, Func<IRowDataProvider, bool>>>(
                StringComparer.OrdinalIgnoreCase)
                {
                    { "binExpr", BuildBinaryFunction },
                    { "betweenExpr", BuildBetweenFunction },
                    { "likeExpr", BuildLikeFunction },
                    { "inExpr", BuildInFunction }
                };

        #endregion

        #region Public Methods

        /// <summary>
        /// Creates a <see cref="Filter"/> from a string of filter criteria.
        /// </summary>
        /// <param name="filterContent">
        /// A filter-criteria string, such as "RecordType != 'BackupPART' and SomeNumber <= 35".
        /// </param>
        /// <returns>
        /// A <see cref="Filter"/> based on the supplied filter criteria.
        /// </returns>
        public static Filter Create(string filterContent)
        {
            // The names passed here must match the keys of FilterBuilders, since BuildFilter
            // rejects any root node whose term name is not one of them.
            var parseTreeNode = FilterGrammarParser.Parse(
                filterContent, 
                new[] { "binExpr", "betweenExpr", "likeExpr", "inExpr" });
            // The whole tree is turned into delegates once, so each row only runs the prebuilt
            // lambdas and is never parsed again.
            var filterFunction = BuildFilter(parseTreeNode);
            return new Filter(filterFunction);
        }

        #endregion

        #region Non-Public Methods

        /// <summary>
        /// Builds the filter from the given parse tree, which was based on this code's
        /// own FilterGrammar.grammar.
        /// </summary>
        /// <param name="parseTreeNode">
        /// A parsed node of LegiTest-style filter criteria.
        /// </param>
        /// <returns>
        /// A function that returns true if a given row matches the filter criteria.
        /// </returns>
        private static Func<IRowDataProvider, bool> BuildFilter(ParseTreeNode parseTreeNode)
        {
            var nodeTypeName = parseTreeNode.Term.Name;
            Func<ParseTreeNode, Func<IRowDataProvider, bool>> code;
            // Lookup ignores case because FilterBuilders was built with
            // StringComparer.OrdinalIgnoreCase.
            if (FilterBuilders.TryGetValue(nodeTypeName, out code))
            {
                return code(parseTreeNode);
            }

            throw new ParseException(string.Format(
                CultureInfo.InvariantCulture, 
                "Unrecognized non-terminal expression type: {0}", 
                nodeTypeName));
        }

        /// <summary>
        /// Builds a filter-function from a parsed binary expression like &lt;expr&gt; &lt;operator&gt; &lt;expr&gt;.
        /// </summary>
        /// <param name="binNode">
        /// A parse node of a binary expression (AND, OR or a comparison operator).
        /// </param>
        /// <returns>
        /// A function that returns true if a given row matches the binary expression.
        /// </returns>
        private static Func<IRowDataProvider, bool> BuildBinaryFunction(ParseTreeNode binNode)
        {
            // Child 1 is the operator token, so the operands sit at indexes 0 and 2.
            var left = BuildValueGetter(binNode.ChildNodes[0]);
            var right = BuildValueGetter(binNode.ChildNodes[2]);
            string operatorText = binNode.ChildNodes[1].Term.Name;
            switch (operatorText)
            {
                // The && and || keep C# short-circuiting, so the right side is not evaluated for a
                // row when the left side already decides the result.
                case "AND": return a => GetBool(left(a), "AND") && GetBool(right(a), "AND");
                case "OR": return a => GetBool(left(a), "OR") || GetBool(right(a), "OR");
                default: 
                    // The operator text is mapped to a comparison type once per row call; an
                    // unknown operator throws here, at evaluation time.
                    return a => Compare(left(a), right(a), GetValueComparisonType(operatorText), operatorText);
            }
        }

        /// <summary>
        /// Evaluates the state of two objects based on the given <see cref="ValueComparisonType"/>, which is
        /// the data-compare engine's method of communicating the equivalent of binary comparison operators
        /// like '=' and '&gt;='.
        /// </summary>
        /// <param name="left">
        /// The left value.
        /// </param>
        /// <param name="right">
        /// The right value
        /// </param>
        /// <param name="valueComparisonType">
        /// The type of binary operation to carry out on the operands.
        /// </param>
        /// <param name="operatorText">
        /// The operator text (to be used in error messages only.)
        /// </param>
        /// <returns>
        /// True if applying the given comparison type to <paramref name="left"/> and <paramref name="right"/>
        /// results in "true", or false if applied to the same values results in "false".  See documentation
        /// of <see cref="ValueComparerFactory"/> for more discussion of how different kinds of comparisons
        /// are affected by <see cref="ValueComparisonType"/>.
        /// </returns>
        private static bool Compare(object left, object right, ValueComparisonType valueComparisonType, string operatorText)
        {
            // Two nulls count as a match for every operator, including '<>' and '<'. One null
            // never matches, even for '<>'.
            if (left == null && right == null)
            {
                return true;
            }

            if (left == null || right == null)
            {
                return false;
            }

            var leftType = left.GetType();
            var rightType = right.GetType();
            // Conversion is tried only when no compatible type exists. For example, with the
            // literal '35' against an Int32 column, the string is converted to Int32 and the
            // lookup runs again.
            var commonType = TypeCompatibilityRules.FindCompatibleType(leftType, rightType);

            if (commonType == null)
            {
                // DBNull against a real value never matches, whatever the operator.
                if (leftType == typeof(DBNull) || rightType == typeof(DBNull))
                {
                    return false;    // If only one is null, they're not equal.
                }
                else if (leftType == typeof(string))
                {
                    // If this condition is true, the left argument is clearly a literal, because
                    // we know this is a SQL expression, so we can parse it as a string.
                    // Unfortunately this means interpreting it as the most probable data type.
                    left = ConvertValue(left, rightType);
                    // The type is taken from the converted value, which lets FindCompatibleType
                    // see the target type rather than string.
                    leftType = left.GetType();
                    commonType = TypeCompatibilityRules.FindCompatibleType(leftType, rightType);
                }
                else if (rightType == typeof(string))
                {
                    right = ConvertValue(right, leftType);
                    rightType = right.GetType();
                    commonType = TypeCompatibilityRules.FindCompatibleType(leftType, rightType);
                }

                // Still nothing? Give up!
                if (commonType == null)
                {
                    throw new InvalidOperationException(string.Format(
                        CultureInfo.CurrentCulture, 
                        "Could not apply the operator '{2}' to operand types '{0}' and '{1}'.",
                        leftType.FullName, 
                        rightType.FullName,
                        operatorText));
                }
            }

            // The comparer reports Equal when the requested relation holds, so the single test
            // below serves every operator.
            var comparerFunc = ValueComparerFactory.Create(commonType, valueComparisonType, string.Empty);
            if (comparerFunc == null)
            {
                throw new InvalidOperationException(string.Format(
                    CultureInfo.CurrentCulture,
                    "Could not apply the operator '{2}' to operand types '{0}' and '{1}'.",
                    leftType.FullName,
                    rightType.FullName,
                    operatorText));
            }

            // A false from here means the relation does not hold. It does not mean the values
            // differ.
            return comparerFunc(left, right) == ValueComparisonResult.Equal;
        }

        /// <summary>
        /// Converts a value into a new type (or the same one if no conversion is needed.)
        /// </summary>
        /// <param name="original">
        /// The original value.
        /// </param>
        /// <param name="targetType">
        /// The target data type.
        /// </param>
        /// <returns>
        /// The original value converted to the target data type.
        /// </returns>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Required because of framework design.")]
        private static object ConvertValue(object original, Type targetType)
        {
            // A null input passes through, so callers get null back rather than an exception.
            if (original == null)
            {
                return null;
            }

            // The outer catch turns every failure from either strategy into one
            // InvalidOperationException that names the value and the target type.
            try
            {
                try
                {
                    // Convert.ChangeType with invariant culture is tried first; for example, "35"
                    // becomes Int32 35 without depending on the machine's locale.
                    return Convert.ChangeType(original, targetType, CultureInfo.InvariantCulture);
                }
                catch (InvalidCastException)
                {
                }
                catch (FormatException)
                {
                }
                catch (OverflowException)
                {
                }

                // Try calling a TypeConverter.ConvertFrom, in cases where casting doesn't work
                // but we know that there's some way to produce a target type from a string (e.g. from a '...' SQL expression)
                return TypeDescriptor.GetConverter(targetType).ConvertFromString(original.ToString());
            }
            catch
            {
                throw new InvalidOperationException(string.Format(
                    CultureInfo.CurrentCulture, 
                    "Could not interpret the value '{0}' as type '{1}'.", 
                    original, 
                    targetType.FullName));
            }
        }

        /// <summary>
        /// Returns appropriate <see cref="ValueComparisonType"/> for an expression operator.
        /// </summary>
        /// <param name="term">
        /// The operator expression (like '=' or '&gt;=' or '&lt;&gt;' or '!&lt;'...) from the filter expression
        /// </param>
        /// <returns>
        /// The equivalent <see cref="ValueComparisonType"/> value for use in data-comparison classes
        /// like <see cref="ValueComparerFactory"/>.
        /// </returns>
        private static ValueComparisonType GetValueComparisonType(string term)
        {
            switch (term)
            {
                case "=":
                    return ValueComparisonType.ExactValue;
                case ">":
                    return ValueComparisonType.GreaterThan;
                case "<":
                    return ValueComparisonType.LessThan;
                case ">=":
                // "!<" and "!>" are SQL Server's not-less-than and not-greater-than spellings, so
                // they share the cases of '>=' and '<='.
                case "!<":    // Not-less-than is the same as greater-or-equal.
                    return ValueComparisonType.GreaterThanOrEqualTo;
                case "<=":
                case "!>":    // Not-greater-than is the same as less-than-or-equal.
                    return ValueComparisonType.LessThanOrEqualTo;
                case "<>":
                case "!=":
                    return ValueComparisonType.NotEqual;
            }

            // This is reached only when BuildBinaryFunction gets an operator that is neither AND
            // nor OR and not listed above.
            throw new ArgumentOutOfRangeException("term", string.Format(
                CultureInfo.CurrentCulture, 
                "Could not find value comparison type for operator '{0}'", 
                term));
        }

        /// <summary>
        /// Safely gets a boolean value from an untyped instance.
        /// </summary>
        /// <param name="o">
        /// The value to test (a <see cref="Boolean"/> is expected in most cases.)
        /// </param>
        /// <param name="word">
        /// The operator keyword ("AND" or "OR") in cases where we apply that to boolean expressions.
        /// </param>
        /// <returns>
        /// The value of <paramref name="o"/> if it is a <see cref="Boolean"/>.<br />
        /// Otherwise an exception is thrown.
        /// </returns>
        private static bool GetBool(object o, string word)
        {
            // Only a real Boolean is accepted. A column value or a literal used directly with
            // AND/OR throws instead of being coerced.
            if (o is bool)
            {
                return (bool)o;
            }

            throw new InvalidOperationException(string.Format(
                CultureInfo.CurrentCulture, 
                "Invalid operand type - expected a boolean value for the keyword '{0}'", 
                word));
        }

        /// <summary>
        /// Builds the parse tree node for a <code>BETWEEN</code> operation.
        /// </summary>
        /// <param name="betweenNode">
        /// A parse node of <code>BETWEEN</code> criteria.<br />
        /// The expression looks like an English phrase: &lt;expr::i&gt; BETWEEN &lt;expr::range_begin&gt; AND 
        /// &lt;expr::range_end&gt;
        /// </param>
        /// <returns>
        /// A function that returns true if a given row matches the <code>BETWEEN</code> criteria.
        /// </returns>
        private static Func<IRowDataProvider, bool> BuildBetweenFunction(ParseTreeNode betweenNode)
        {
            Func<IRowDataProvider, object> inner = BuildValueGetter(betweenNode.ChildNodes[0]);
            Func<IRowDataProvider, object> begin = BuildValueGetter(betweenNode.ChildNodes[2]);
            Func<IRowDataProvider, object> end = BuildValueGetter(betweenNode.ChildNodes[4]);
            // Both bounds are inclusive, as in SQL: 5 BETWEEN 1 AND 5 is true. Child 3 is the AND
            // keyword. The inner value is fetched once for each bound, and the upper bound is not
            // checked when the lower one fails.
            return a => Compare(inner(a), begin(a), ValueComparisonType.GreaterThanOrEqualTo, "BETWEEN")
                && Compare(inner(a), end(a), ValueComparisonType.LessThanOrEqualTo, "BETWEEN");
        }

        /// <summary>
        /// Builds a filter-function from a parsed expression like &lt;expr&gt; NOT? LIKE &lt;sql_wildcard_literal&gt;.
        /// </summary>
        /// <param name="likeNode">
        /// A parse node of <code>LIKE</code> criteria.<br />
        /// The expression looks like an English phrase: &lt;expr::i&gt; NOT? LIKE &lt;expr::pattern&gt; 
        /// &lt;expr::pattern&gt; is also assumed the SQL wildcard literal string <code>%daytona%</code>, rather
        /// than a column name or a cast/conversion function.
        /// </param>
        /// <returns>
        /// A function that returns true if a given row matches the <code>LIKE</code> criteria.
        /// </returns>
        private static Func<IRowDataProvider, bool> BuildLikeFunction(ParseTreeNode likeNode)
        {
            ParseTreeNode notNode = likeNode.ChildNodes[1];
            // An optional NOT shifts later children by one, so the pattern sits at index 3 instead
            // of 2.
            bool isNot = notNode.Term.Name == "NOT";
            int patternIndex = isNot ? 3 : 2;
            // The pattern is read straight from the token, so it has to be a literal; a column
            // name here would be used as pattern text.
            string pattern = likeNode.ChildNodes[patternIndex].Token.ValueString;
            // The regex is built and compiled once per filter and then reused for every row.
            var regex = new Regex(WildcardStringToRegexPattern(pattern), RegexOptions.Compiled);
            var inner = BuildValueGetter(likeNode.ChildNodes[0]);
            if (isNot)
            {
                // The value is matched through ToString(), so numbers match by their text form;
                // DBNull gives an empty string.
                return a => !regex.IsMatch(inner(a).ToString());
            }
            else
            {
                return a => regex.IsMatch(inner(a).ToString());
            }
        }

        /// <summary>
        /// Builds a filter-function from a parsed expression like &lt;expr&gt; NOT? IN '(' &lt;expr_list&gt; ')'.
        /// </summary>
        /// <param name="inNode">
        /// A parse node of <code>IN</code> criteria.<br />
        /// The expression looks like an English phrase: &lt;expr::i&gt; NOT? IN '(' &lt;expr_list::list&gt; ')'.
        /// </param>
        /// <returns>
        /// A function that returns true if a given row matches the <code>IN</code> criteria.
        /// </returns>
        private static Func<IRowDataProvider, bool> BuildInFunction(ParseTreeNode inNode)
        {
            var inner = BuildValueGetter(inNode.ChildNodes[0]);
            bool isNot = inNode.ChildNodes[1].Term.Name == "NOT";
            // With NOT the list node moves from index 2 to index 3. Index 1 or 2 holds the IN
            // keyword and the parentheses are not children here.
            var sets = from valueNode in inNode.ChildNodes[isNot ? 3 : 2].ChildNodes
                       select BuildValueGetter(valueNode);
            // The getters are materialized once, so the LINQ query is not rebuilt on every row.
            var setArray = sets.ToList();
            return a =>
                {
                    // The list item is passed as the left operand, and the row value as the right
                    // one. Any() stops at the first match. An empty list gives false for IN and
                    // true for NOT IN.
                    bool result = setArray.Any(
                        f => Compare(f(a), inner(a), ValueComparisonType.ExactValue, "IN"));
                    if (!isNot)
                    {
                        return result;
                    }
                    else
                    {
                        return !result;
                    }
                };
        }

        /// <summary>
        /// Converts a SQL wildcard pattern (as used with <code>LIKE</code>) into an anchored regular expression.
        /// </summary>
        /// <param name="pattern">
        /// The SQL wildcard pattern, where '%' matches any run of characters and '_' matches a single character.
        /// </param>
        /// <returns>
        /// The equivalent regular expression pattern.
        /// </returns>
        private static string WildcardStringToRegexPattern(string pattern)
        {
            // Escaping comes first so that regex metacharacters in the pattern stay literal.
            // Regex.Escape leaves '%' and '_' untouched, so they can still be replaced afterwards.
            var builder = new StringBuilder(Regex.Escape(pattern));
            // The anchors make the match cover the whole value, as LIKE does. Without them 'ab'
            // LIKE 'a' would match.
            builder.Insert(0, "^");
            builder.Append("$");
            // Example: "a%b_" becomes "^a.*?b.$".
            builder.Replace("%", ".*?").Replace("_", ".");
            // Undoing the escape of '[', ']' and '^' lets SQL character sets like [a-c] and [^x]
            // act as regex classes.
            builder.Replace("\\[", "[").Replace("\\]", "]").Replace("\\^", "^");
            return builder.ToString();
        }

        /// <summary>
        /// Builds a value-evaluating function based on the type of filter term in <paramref name="node"/>.
        /// </summary>
        /// <param name="node">
        /// The parsed expression (usually a term-expression non-terminal, but could conceivably 
        /// also be a non-terminal.)
        /// </param>
        /// <returns>
        /// A lambda function that accepts an <see cref="IRowDataProvider"/> (e.g. a row of data from a table, or column
        /// date from SMO, or a manufactured row of data of our own.)  The return is the data value
        /// of the "column" indicated by the <paramref name="node"/> parameter, where the column may be actually
        /// an expression in the filter like '12' or "name" or "name::string" or "'some text'" or any operator.
        /// </returns>
        private static Func<IRowDataProvider, object> BuildValueGetter(ParseTreeNode node)
        {
            string nodeTypeName = node.Term.Name;
            Func<ParseTreeNode, Func<IRowDataProvider, bool>> code;
            if (FilterBuilders.TryGetValue(nodeTypeName, out code))
            {
                // A nested comparison or logical node yields a bool, which is boxed as an object
                // so that AND/OR can read it through GetBool.
                Func<IRowDataProvider, bool> nestedFilter = code(node);
                return a => nestedFilter(a);
            }

            string tokenText = node.Token.ValueString;
            switch (nodeTypeName)
            {
                case "number":
                    // The literal is parsed again on each row call, and the result type follows
                    // from ParseNumber's order.
                    return a => ParseNumber(tokenText);
                case "string":
                    // String tokens are returned as-is; Compare converts them to the other
                    // operand's type when needed.
                    return a => tokenText;
                case "id_simple":
                    // Column names are resolved against the row at evaluation time, not when the
                    // filter is built.
                    return a => a.GetValue(tokenText);
            }

            throw new ParseException(string.Format(
                CultureInfo.InvariantCulture, "Unrecognized terminal expression type: {0}", nodeTypeName));
        }

        /// <summary>
        /// Parses a number (from a token in the filter grammar) as a number data type.
        /// </summary>
        /// <param name="text">
        /// The filter-text literal.
        /// </param>
        /// <returns>
        /// A <see cref="System.Byte"/> for 0 &lt; n &lt;= 255.<br />
        /// A <see cref="System.Int16"/> for -32,768 &lt;= n &lt; 32,767.<br />
        /// A <see cref="System.Int32"/> -2,147,483,648 &lt;= n &lt; 2,147,483,647.<br />
        /// A <see cref="System.Int64"/> for -9,223,372,036,854,775,808 &lt;= n &lt; 9,223,372,036,854,775,807.<br />
        /// A <see cref="System.Double"/> for floating-point numbers between +/- 10^^308 and 10^^324.<br />
        /// A <see cref="System.Decimal"/> for floating-point numbers between +/- 10^^28.
        /// </returns>
        private static object ParseNumber(string text)
        {
            byte byteParse;
            // The types are tried from narrowest to widest, so the first one that fits wins. For
            // example, "200" gives byte, "300" gives short and "-5" gives short, because byte
            // rejects negatives. "1.5" fails every integer parse and becomes double.
            if (byte.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, out byteParse))
            {
                return byteParse;
            }

            short shortParse;
            // NumberStyles.Any with invariant culture also accepts separators, so "1,000" parses
            // as the short 1000.
            if (short.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, out shortParse))
            {
                return shortParse;
            }

            int intParse;
            if (int.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, out intParse))
            {
                return intParse;
            }

            long longParse;
            if (long.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, out longParse))
            {
                return longParse;
            }

            // Double is tried before decimal, so a fractional literal comes back as double
            // whenever double can parse it.
            double doubleParse;
            if (double.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, out doubleParse))
            {
                return doubleParse;
            }

            decimal decimalParse;
            if (decimal.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, out decimalParse))
            {
                return decimalParse;
            }

            throw new ParseException(
                string.Format(
                    CultureInfo.InvariantCulture, 
                    "Could not parse the value '{0}' as a number type", 
                    text));
        }

        #endregion
    }
}
