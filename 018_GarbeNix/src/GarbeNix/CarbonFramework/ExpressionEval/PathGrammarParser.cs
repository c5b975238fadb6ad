using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Irony.Parsing;

namespace GarbeNix.CarbonFramework.ExpressionEval
{
    /// <summary>
    /// Provides methods that parse text into the tree structure that corresponds to the grammar defined by <see cref="PathGrammar"/>.
    /// </summary> 
    public static class PathGrammarParser
    {
        /// <summary>
        /// Parses the specified input text into the tree structure defined by <see cref="PathGrammar"/>
        /// </summary>
        /// <param name="inputText">The input text to be parsed</param>
        /// <returns>The resulting parse tree</returns>
        public static ParseTreeNode Parse(string inputText)
        {
            // Both null and an empty string are rejected here, and both raise
            // ArgumentNullException, so an empty selector never reaches the parser.
            if (string.IsNullOrEmpty(inputText))
            {
                throw new ArgumentNullException("inputText");
            }
            // A new Parser is built on every call over the shared language data, so each call gets
            // its own parser state.
            var parser = new Parser(PathGrammarProvider.LanguageData);
            var parseTree = parser.Parse(inputText);

            // Every parser message is joined into one exception text, with line and column shifted
            // from zero-based to one-based, so "Error at line 1, column 4" points at the fourth
            // character of the first line.
            if (parseTree.Status == ParseTreeStatus.Error)
            {
                throw new PathParseException(string.Format(
                    CultureInfo.CurrentCulture,
                    "Could not parse the selector text '{0}': {1}",
                    inputText,
                    parseTree.ParserMessages.Select(
                        message => string.Format(
                            CultureInfo.CurrentCulture,
                            "Error at line {0}, column {1}: {2}",
                            message.Location.Line + 1,
                            message.Location.Column + 1,
                            message.Message)).Aggregate(JoinWithNewLine)));
            }


            /* The only possible valid start of expressions are:
             * - The SeparatorGroup node.  This would occur when users specify a path that starts with "/" or "//".
             * - A PathExpressionList - such a selector would start with a element test.
             * 
             * If the parse tree yields anything else, the cause of the problem must be internal to the parser.
             */

            return ExpectNodeType(parseTree.Root, new[] { PathGrammar.SeparatorGroup, PathGrammar.PathExpressionList });
        }

        /// <summary>
        /// Joins two texts with a line break between them
        /// </summary>
        /// <param name="first">The first text</param>
        /// <param name="second">The second text</param>
        /// <returns>The joined text</returns>
        internal static string JoinWithNewLine(string first, string second)
        {
            // Used as the seed-less Aggregate step: with a single message it is never called, and
            // with none Aggregate would throw instead of joining.
            return first + Environment.NewLine + second;
        }

        /// <summary>
        /// Validates that the given node matches one of the the specified node types, and return it if there is a match
        /// </summary>
        /// <param name="root">The candidate root node to validate</param>
        /// <param name="expectedNodeTypes">The list of valid node types</param>
        /// <returns>The root node, if it is not null and the type is valid, otherwise throws an exception.</returns>
        internal static ParseTreeNode ExpectNodeType(ParseTreeNode root, IList<string> expectedNodeTypes)
        {
            // Checked before the type test because root.Term.Name below would otherwise fail with
            // a less specific exception.
            if (root == null)
            {
                throw new ArgumentNullException("root");
            }

            if (expectedNodeTypes == null)
            {
                throw new ArgumentNullException("expectedNodeTypes");
            }

            // The comparison is ordinal, so node type names must match the grammar constants
            // exactly, including case.
            if (!expectedNodeTypes.Any(x => string.Equals(root.Term.Name, x, StringComparison.Ordinal)))
            {
                // The expected types are listed joined by "/", as in
                // "SeparatorGroup/PathExpressionList".
                throw new PathParseException(
                    "Expected a node of type '{0}' and received a node of type '{1}'",
                    expectedNodeTypes.Aggregate((one, two) => one + "/" + two),
                    root.Term.Name);
            }

            return root;
        }
    }
}
