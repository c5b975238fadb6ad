using System.Diagnostics.CodeAnalysis;
using Irony.Parsing;
using GarbeNix.Common.SoftSecure.Client;

namespace GarbeNix.CarbonFramework.ExpressionEval
{
    /// <summary>
    /// Provides a grammar by which Carbon path selectors are formed.
    /// </summary>
    public class PathGrammar : Grammar
    {
        /// <summary>
        /// The name of the "&&" operator
        /// </summary>
        public const string AndOperator = "&&";

        /// <summary>
        /// The XML path text of the "*" symbol when used in element matching
        /// </summary>
        public const string AnyNode = "*";

        /// <summary>
        /// Constant for the name of a non terminal that track a binary expression
        /// </summary>
        public const string BinaryExpression = "BinaryExpression";

        /// <summary>
        /// The ")" symbol.
        /// </summary>
        public const string CloseParenthesis = ")";

        /// <summary>
        /// The name for a non-terminal that tracks a conditional expression
        /// </summary>
        public const string Conditional = "Conditional";

        /// <summary>
        /// The closing conditional brace.
        /// </summary>
        public const string ConditionalCloseBrace = "]";

        /// <summary>
        /// The name for a non terminal that tracks a component of a conditional expression
        /// </summary>
        public const string ConditionalComponent = "ConditionalComponent";

        /// <summary>
        /// The name of a non terminal that track the content of a conditional expressions and is surrounded by grouping braces
        /// </summary>
        public const string ConditionalExpression = "ConditionalExpression";

        /// <summary>
        /// The opening conditional brace.
        /// </summary>
        public const string ConditionalOpenBrace = "[";

        /// <summary>
        /// The name of the "contains" operator.
        /// </summary>
        public const string ContainsOperator = ".contains(";

        /// <summary>
        /// The ".' symbol
        /// </summary>
        public const string CurrentNode = ".";

        /// <summary>
        /// The '"' symbol.
        /// </summary>
        public const string DoubleQuote = "\"";

        /// <summary>
        /// The name of the "//" operator
        /// </summary>
        public const string DoubleSeparator = "//";

        /// <summary>
        /// The name for a non-terminal that tracks an equality operator
        /// </summary>
        public const string EqualOperator = "==";

        /// <summary>
        /// The name of the "regex matches" operator.
        /// </summary>
        public const string MatchesOperator = "->";

        /// <summary>
        /// The name for a non-terminal that tracks a negated conditional, as in a !(expression)
        /// </summary>
        public const string NegatedConditional = "NegatedConditional";

        /// <summary>
        /// The name for a non-terminal that tracks an inequality operator
        /// </summary>
        public const string NotEqualOperator = "!=";

        /// <summary>
        /// The name of the "!" symbol.
        /// </summary>
        public const string NotOperator = "!";

        /// <summary>
        /// The name of the ".name()" object property selector
        /// </summary>
        public const string ObjectNameSelector = "name()";

        /// <summary>
        /// The name of the ".type()" object property selector
        /// </summary>
        public const string ObjectTypeSelector = "type()";

        /// <summary>
        /// The name for a non-terminal that tracks references to object properties
        /// </summary>
        public const string ObjectValueReference = "ObjectValueReference";

        /// <summary>
        /// The name of the "(" symbol.
        /// </summary>
        public const string OpenParenthesis = "(";

        /// <summary>
        /// The name of the "||" operator.
        /// </summary>
        public const string OrOperator = "||";

        /// <summary>
        /// The name for referring to "parent"
        /// </summary>
        public const string ParentNode = "..";

        /// <summary>
        /// Constant for the name of a non terminal that matches a single element.
        /// </summary>
        public const string PathElement = "PathElement";

        /// <summary>
        /// The name for a non terminal that tracks a list of overall expressions.
        /// </summary>
        public const string PathExpressionList = "PathExpressionList";

        /// <summary>
        /// Constant for the name of a terminal that tracks a element or attribute
        /// </summary>
        public const string PropertyElement = "PropertyElement";

        /// <summary>
        /// The name prefix for an attribute
        /// </summary>
        public const string PropertyNamePrefix = "@";

        /// <summary>
        /// The ".name()" property name selector
        /// </summary>
        public const string PropertyNameSelector = ".name()";

        /// <summary>
        /// The ".type()" property type selector
        /// </summary>
        public const string PropertyTypeSelector = ".type()";

        /// <summary>
        /// The name for a non-terminal that tracks references to element or attribute properties
        /// </summary>
        public const string PropertyValueReference = "PropertyValueReference";

        /// <summary>
        /// The ".value()" property value selector
        /// </summary>
        public const string PropertyValueSelector = ".value()";

        /// <summary>
        /// The ^ symbol
        /// </summary>
        public const string RecursiveParentSeparator = "^";

        /// <summary>
        /// The "/" symbol.
        /// </summary>
        public const string Separator = "/";

        /// <summary>
        /// The name for a non terminal that tracks a separator between a node's relative position
        /// </summary>
        public const string SeparatorGroup = "SeparatorGroup";

        /// <summary>
        /// The name of the "startswith" operator.
        /// </summary>
        public const string StartsWithOperator = ".startswith(";

        /// <summary>
        /// The name for a non terminal that tracks a string value
        /// </summary>
        public const string String = "String";

        /// <summary>
        /// The name of the " " symbol.
        /// </summary>
        public const string WhiteSpace = " ";

        /// <summary>
        /// Initializes a new instance of the <see cref="PathGrammar"/> class from scratch
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1809:AvoidExcessiveLocals",
            Justification = "Performance not an issue as the language data is cached")]
        public PathGrammar()
            : base(false)
        {
            // The grammar cannot be built without this licence check passing, so the cached
            // language data is never created while it throws.
            ClientLicenseManager.ThrowIfNoApplicationCodeLicensed(true);

            // 1. Terminals
            var stringValue = new StringLiteral(
                String,
                DoubleQuote,
                StringOptions.NoEscapes | StringOptions.AllowsLineBreak | StringOptions.AllowsDoubledQuote);

            // Below are all valid characters in an element name.
            var elementName = new IdentifierTerminal(
                PathElement,
                @"_£$%&#" + PathGrammar.PropertyNamePrefix + @"{}?<>,.;:-=+",
                @"_£$%^&#{}?<>,;:-=+0123456789")
            {
                Priority = TerminalPriority.Low // But make this terminal low in priority
            };

            // Below are all valid characters in a property name.
            var propertyName = new IdentifierTerminal(
                PropertyElement,
                @"_£$%&*#" + PathGrammar.PropertyNamePrefix + @"{}?<>+",
                PathGrammar.PropertyNamePrefix)
            {
                Priority = TerminalPriority.Low, // But make this terminal low in priority
                AllFirstChars = PathGrammar.PropertyNamePrefix
            };

            // Punctuation
            var openPar = TerminalNamed(OpenParenthesis);
            // Punctuation terms are marked so they are dropped from the tree; parentheses and
            // brackets never appear as child nodes.
            var closePar = TerminalNamed(CloseParenthesis);
            var openBrace = TerminalNamed(ConditionalOpenBrace);
            var closeBrace = TerminalNamed(ConditionalCloseBrace);

            // Expression Operators
            var currentNode = KeywordTerminal(CurrentNode);
            // Keyword terms are flagged as operators, unlike the punctuation above, so they stay
            // in the parse tree for later evaluation.
            var parentNode = KeywordTerminal(ParentNode);
            var anyNode = KeywordTerminal(AnyNode);
            var separator = KeywordTerminal(Separator);
            // A single "/" is lowered in priority so that "//" is chosen when the scanner sees two
            // slashes.
            separator.Priority = TerminalPriority.Low;
            var doubleSeparator = KeywordTerminal(DoubleSeparator);

            // "/", "//" and "^" form one group, so every place a separator is allowed also accepts
            // a recursive-parent step.
            var separatorGroup = new NonTerminal(SeparatorGroup)
            {
                Rule = separator | doubleSeparator | KeywordTerminal(RecursiveParentSeparator)
            };

            // Conditional Operators
            var matchOp = KeywordTerminal(MatchesOperator);
            // The "contains" and "startswith" tokens already include the opening parenthesis, so
            // their rules below end with a closing parenthesis only.
            var containsOp = KeywordTerminal(ContainsOperator);
            var startsWithOp = KeywordTerminal(StartsWithOperator);
            var equalOp = KeywordTerminal(EqualOperator);
            var unequalOp = KeywordTerminal(NotEqualOperator);
            var andOp = KeywordTerminal(AndOperator);
            var orOp = KeywordTerminal(OrOperator);
            // "!" is punctuation and is dropped from the tree; a negation shows only through the
            // NegatedConditional node.
            var notOp = TerminalNamed(NotOperator);
            
            // Matchable is declared before its rule so the conditional rules can refer to it; its
            // rule is set further down.
            var matchable = new NonTerminal("Matchable");
            var conditionalComponent = new NonTerminal(ConditionalComponent);
            var conditionalOperator = new NonTerminal("ConditionalOperator")
            {
                Rule = matchOp | equalOp | unequalOp
            };

            // Each comparison has a matchable on both sides, as in @a == "x", @a.contains("x") or
            // @a.startswith("x").
            conditionalComponent.Rule = (matchable + conditionalOperator + matchable)
                | (matchable + containsOp + matchable + closePar)
                | (matchable + startsWithOp + matchable + closePar);

            // Only "&&" and "||" combine conditionals; there is no precedence between them in this
            // grammar.
            var conditionalCombinationOperator = new NonTerminal("ConditionalCombinationOperator")
            {
                Rule = andOp | orOp
            };

            // Expression parsing
            var expressionElementList = new NonTerminal(PathExpressionList);

            /* A conditional expression is a set of conditionals grouped within braces, or it is a possible '!' followed by
             * a set of conditionals grouped within parantheses.  The conditionals are binary expressions made up of other
             * terminals.
             */
            var conditionalExpressionContent = new NonTerminal("ConditionalExpressionContent");
            // A conditional may appear bare or wrapped in parentheses; the parentheses are dropped
            // because they are punctuation.
            var conditional = new NonTerminal(Conditional)
            {
                Rule = conditionalExpressionContent
                    | (openPar + conditionalExpressionContent + closePar)
            };

            // Negation requires parentheses, so "!(@a == "x")" parses but "!@a == "x"" does not.
            var negatedConditional = new NonTerminal(NegatedConditional)
            {
                Rule = notOp + openPar + conditionalExpressionContent + closePar
            };

            // Lets the binary rule accept plain and negated conditionals on either side.
            var wrappedConditional = new NonTerminal("WrappedConditional")
            {
                Rule = conditional | negatedConditional
            };

            // Exactly two operands per binary node; longer chains nest through the content rule,
            // which itself allows another binary expression.
            var binaryExpression = new NonTerminal(BinaryExpression)
            {
                Rule = wrappedConditional + conditionalCombinationOperator + wrappedConditional
            };

            // A nested path list is allowed as content, so a bracket may hold a path such as
            // [child/@a] on its own; this makes the grammar recursive through the path list.
            conditionalExpressionContent.Rule = conditionalComponent | binaryExpression | expressionElementList;

            // Square brackets always wrap either a conditional or a negated conditional; the
            // brackets themselves are dropped as punctuation.
            var conditionalExpression = new NonTerminal(ConditionalExpression)
            {
                Rule = (openBrace + conditional + closeBrace)
                    | (openBrace + negatedConditional + closeBrace)
            };

            // Property references
            var nameSelector = KeywordTerminal(PathGrammar.PropertyNameSelector);
            // The property selectors include the leading dot, so they must follow a property name
            // directly, as in @a.value().
            var valueSelector = KeywordTerminal(PathGrammar.PropertyValueSelector);
            var typeSelector = KeywordTerminal(PathGrammar.PropertyTypeSelector);
            // The object selectors have no leading dot and stand alone, as in name() == "x".
            var objectNameSelector = KeywordTerminal(PathGrammar.ObjectNameSelector);
            var objectTypeSelector = KeywordTerminal(PathGrammar.ObjectTypeSelector);

            // An empty node named "." lets a bracket start a path element without an element name,
            // as in [@a == "x"].
            var currentNodeSelector = new NonTerminal(CurrentNode)
            {
                Rule = Empty
            };

            // Only one of these values can be specified
            var propertySelector = new NonTerminal("PropertyReferenceSelector")
            {
                Rule = Empty | nameSelector | valueSelector | typeSelector
            };

            // An empty selector is allowed, so a bare property name such as @a is a valid
            // reference.
            var propertyValueReference = new NonTerminal(PropertyValueReference)
            {
                Rule = propertyName + propertySelector
            };

            // Object references take no property name and only read the current node's name or
            // type.
            var objectValueReference = new NonTerminal(ObjectValueReference)
            {
                Rule = objectNameSelector | objectTypeSelector
            };

            // Strings are matchable too, so both sides of a comparison may be literals.
            matchable.Rule = propertyValueReference | objectValueReference | stringValue;
            
            // Path Expressions
            var pathElement = new NonTerminal(PathElement)
            {
                Rule =
                    currentNode
                    | parentNode
                    | anyNode
                    | stringValue
                    | elementName
                    | (currentNodeSelector + conditionalExpression)
                    | (anyNode + conditionalExpression)
                    | (stringValue + conditionalExpression)
                    | (elementName + conditionalExpression)
                    | (currentNode + conditionalExpression)
                    | (parentNode + conditionalExpression)
            };

            // Root is created here but its rule is set only after the path list, because the list
            // rule refers to itself.
            Root = new NonTerminal("Root");

            // Left recursion builds the list one separator and element at a time; the last form
            // allows a trailing separator such as "a/".
            expressionElementList.Rule =
                pathElement
                | (separatorGroup + pathElement)
                | (expressionElementList + separatorGroup + pathElement)
                | (expressionElementList + separatorGroup);

            // A root of only a separator, such as "/", is valid; the parser checks the resulting
            // root type because Root itself is transient.
            Root.Rule = expressionElementList | separatorGroup;

            // Mark transient nodes
            MarkTransient(
                conditionalExpression,
                propertySelector,
                conditionalOperator,
                matchable,
                conditionalCombinationOperator,
                wrappedConditional,
                conditionalExpressionContent,
                Root);
        }

        /// <summary>
        /// Operator flag keeps the term in the tree while marking it as an operator.
        /// </summary>
        private KeyTerm KeywordTerminal(string keyword)
        {
            KeyTerm term = ToTerm(keyword);
            term.SetFlag(TermFlags.IsOperator);
            return term;
        }

        /// <summary>
        /// Marked as punctuation, so the term is matched but never kept as a tree node.
        /// </summary>
        private KeyTerm TerminalNamed(string keyword)
        {
            KeyTerm term = ToTerm(keyword);
            MarkPunctuation(keyword);
            return term;
        }
    }
}
