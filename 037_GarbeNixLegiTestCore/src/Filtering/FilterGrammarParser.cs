namespace GarbeNix.LegiTest.Core.Filtering
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using Irony.Parsing;
    using Irony.Parsing;
    using Irony;

    /// <summary>
    /// Provides static methods to allow consumers to validate that their input is a valid expression in terms of the grammar.
    /// </summary>
    public static class FilterGrammarParser
    {
        /// <summary>
        /// Parses the inputText and produces an Irony.Parsing.Parser.ParseTreeNode if the function completes successfully, or throws a ParseException if the input cannot be parsed.
        /// </summary>
        /// <param name="inputText">The text to parse.</param>
        /// <param name="expectedNodeType">Expected key on the root node of the resulting parse tree.</param>
        /// <returns>Returns the Irony.Parsing.Parser.ParseTreeNode produced as a result of parsing the input text.</returns>
        /// <exception cref="ParseException">Thrown when the input is not successfully parsed by the grammar.</exception>
        public static ParseTreeNode Parse(string inputText, string expectedNodeType)
        {
            // The single-key overload also rejects an empty key, which the list overload would
            // accept and then never match.
            if (string.IsNullOrEmpty(expectedNodeType))
            {
                throw new ArgumentNullException("expectedNodeType");
            }

            return Parse(inputText, new[] { expectedNodeType });
        }

        /// <summary>
        /// Parses the inputText and produces an Irony.Parsing.Parser.ParseTreeNode if the function completes successfully, or throws a ParseException if the input cannot be parsed.
        /// </summary>
        /// <param name="inputText">The text to parse.</param>
        /// <param name="expectedNodeTypes">Expected node types on the root node of the resulting parse tree.</param>
        /// <returns>Returns the Irony.Parsing.Parser.ParseTreeNode produced as a result of parsing the input text.</returns>
        /// <exception cref="ParseException">Thrown when the input is not successfully parsed by the grammar.</exception>
        public static ParseTreeNode Parse(string inputText, IList<string> expectedNodeTypes)
        {
            // Empty text is rejected before parsing, so an empty filter surfaces as an argument
            // error rather than a ParseException.
            if (string.IsNullOrEmpty(inputText))
            {
                throw new ArgumentNullException("inputText");
            }

            if (expectedNodeTypes == null)
            {
                throw new ArgumentNullException("expectedNodeTypes");
            }

            // A parser is created per call while the language data is shared, so concurrent calls
            // do not share parser state.
            Parser parser = new Parser(FilterGrammarProvider.LanguageData);

            var parsedTree = parser.Parse(inputText);

            if (parsedTree.Status == ParseTreeStatus.Error)
            {
                // Every parser message becomes one line of the exception text; Aggregate without a
                // seed needs at least one message when the status is Error.
                throw new ParseException(parsedTree.ParserMessages.Select(FormatLogMessage).Aggregate(JoinMessages));
            }

            // Parsing can succeed and still fail here when the root expression is not one of the
            // requested kinds, for example a LIKE where a BETWEEN was expected.
            return Validate(parsedTree.Root, expectedNodeTypes);
        }

        /// <summary>
        /// Formats a parser message with its line and column.
        /// </summary>
        /// <param name="message">The parser message.</param>
        /// <returns>The formatted message.</returns>
        internal static string FormatLogMessage(LogMessage message)
        {
            if (message == null)
            {
                throw new ArgumentNullException("message");
            }

            // Irony reports zero-based positions; adding one gives the one-based line and column a
            // user sees, so the first character is line 1, column 1.
            return string.Format(CultureInfo.CurrentCulture, "Error at line {0}, column {1}: {2}", message.Location.Line + 1, message.Location.Column + 1, message.Message);
        }

        /// <summary>
        /// Joins two messages on separate lines.
        /// </summary>
        /// <param name="x">The first message.</param>
        /// <param name="y">The second message.</param>
        /// <returns>The joined messages.</returns>
        internal static string JoinMessages(string x, string y)
        {
            if (x == null)
            {
                throw new ArgumentNullException("x");
            }

            if (y == null)
            {
                throw new ArgumentNullException("y");
            }

            // Used as the Aggregate step, so three messages come out as three lines.
            return x + Environment.NewLine + y;
        }

        /// <summary>
        /// Validates a parse tree node has the expected node key
        /// </summary>
        /// <param name="root">Irony.Parsing.Parser.ParseTreeNode to evaluate.</param>
        /// <param name="expectedNodeType">Expected node key.</param>
        /// <returns>Returns the Irony.Parsing.Parser.ParseTreeNode upon successful validation.</returns>
        /// <exception cref="ParseException">Thrown when the node does not have the expected key.</exception>
        public static ParseTreeNode Validate(ParseTreeNode root, string expectedNodeType)
        {
            if (string.IsNullOrEmpty(expectedNodeType))
            {
                throw new ArgumentNullException("expectedNodeType");
            }

            return Validate(root, new[] { expectedNodeType });
        }

        /// <summary>
        /// Validates a parse tree node has one of the expected node key.
        /// </summary>
        /// <param name="root">Irony.Parsing.Parser.ParseTreeNode to evaluate.</param>
        /// <param name="expectedNodeTypes">Expected node types.</param>
        /// <returns>Returns the Irony.Parsing.Parser.ParseTreeNode upon successful validation.</returns>
        /// <exception cref="ParseException">Thrown when the node does not have one of the expected node types.</exception>
        public static ParseTreeNode Validate(ParseTreeNode root, ICollection<string> expectedNodeTypes)
        {
            if (root == null)
            {
                throw new ArgumentNullException("root");
            }

            if (expectedNodeTypes == null)
            {
                throw new ArgumentNullException("expectedNodeTypes");
            }
            
            // Node names are compared case-sensitively against keys such as
            // FilterGrammar.BinaryExpression.
            if (!expectedNodeTypes.Any(x => string.Equals(root.Term.Name, x, StringComparison.Ordinal)))
            {
                // The expected keys are joined with slashes, as in "binExpr/inExpr"; an empty
                // collection has no keys to join and makes Aggregate throw instead.
                throw new ParseException("Expected a node of type '{0}' and received a node of type '{1}'", expectedNodeTypes.Aggregate((x, y) => x + "/" + y), root.Term.Name);
            }

            return root;
        }
    }
}
