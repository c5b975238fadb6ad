namespace GarbeNix.LegiTest.Core.Filtering
{
    using ActiproSoftware.Text.Analysis.Implementation;
    using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting;
    using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation;
    using IronyIntegration;
    using Irony.Parsing;
    using Irony.Parsing;
    using Irony.Parsing;

    /// <summary>
    /// Class defining the grammar of the syntax highlighter. This
    /// class defines various values as well as the "game rules" of
    /// the highlighter.
    /// </summary>
    public class FilterGrammar : SyntaxEditableGrammar
    {
        /// <summary>
        /// Keyword for the not term.
        /// </summary>
        public const string Not = "NOT";

        /// <summary>
        /// Term list key
        /// </summary>
        public const string TerminalList = "termList";

        /// <summary>
        /// Binary (compare) expression key
        /// </summary>
        public const string BinaryExpression = "binExpr";

        /// <summary>
        /// Like expression key
        /// </summary>
        public const string LikeExpression = "likeExpr";

        /// <summary>
        /// Between expression key
        /// </summary>
        public const string BetweenExpression = "betweenExpr";

        /// <summary>
        /// In expression key
        /// </summary>
        public const string InExpression = "inExpr";

        /// <summary>
        /// Number literal key
        /// </summary>
        public const string NumberLiteral = "number";

        /// <summary>
        /// String literal key
        /// </summary>
        public const string StringLiteral = "string";

        /// <summary>
        /// Field reference key
        /// </summary>
        public const string FieldReference = "id_simple";

        /// <summary>
        /// And operator key
        /// </summary>
        public const string And = "AND";

        /// <summary>
        /// Or operator key
        /// </summary>
        public const string Or = "OR";

        /// <summary>
        /// Comment key
        /// </summary>
        public const string Comment = "comment";

        /// <summary>
        /// Line comment key
        /// </summary>
        public const string LineComment = "line_comment";

        /// <summary>
        /// Like operation key
        /// </summary>
        public const string Like = "LIKE";

        /// <summary>
        /// IN operation key
        /// </summary>
        public const string In = "IN";

        /// <summary>
        /// Between operation key
        /// </summary>
        public const string Between = "BETWEEN";

        /// <summary>
        /// Initializes a new instance of the <see cref="FilterGrammar"/> class.
        /// </summary>
        public FilterGrammar()
            : base(false)
        {
            // Define the terminals
            CommentTerminal cm = new CommentTerminal(Comment, "/*", "*/");

            // The line comment ends at either line break form, so text typed after "--" is skipped
            // up to the end of the line.
            CommentTerminal lineCm = new CommentTerminal(LineComment, "--", "\n", "\r\n");

            // Registering both comment terminals as non-grammar terminals lets comments appear
            // anywhere between tokens without any rule mentioning them.
            NonGrammarTerminals.Add(cm);
            NonGrammarTerminals.Add(lineCm);

            // Define the NonTerminals
            NonTerminal expression = new NonTerminal("expression");
            NonTerminal term = new NonTerminal("term");
            // The root only accepts complete comparisons, so a bare literal, field or
            // parenthesised tuple is rejected as a whole filter even though it is a valid
            // expression.
            NonTerminal root = new NonTerminal("rootExpression");
            NonTerminal binOp = new NonTerminal("binOp");
            NonTerminal tuple = new NonTerminal("tuple");
            NonTerminal termList = new NonTerminal(TerminalList);
            NonTerminal binaryExpression = new NonTerminal(BinaryExpression);
            NonTerminal likeExpression = new NonTerminal(LikeExpression);
            NonTerminal betweenExpression = new NonTerminal(BetweenExpression);
            NonTerminal inExpression = new NonTerminal(InExpression);

            // Integer literals are tried as Int64 before Int32, so whole numbers come out as
            // 64-bit values.
            NumberLiteral number = new NumberLiteral(NumberLiteral)
            {
                DefaultIntTypes = new[] { System.TypeCode.Int64, System.TypeCode.Int32 }
            };
            // Strings use single quotes, and a doubled quote inside one stands for a literal
            // quote, as in 'O''Brien'.
            StringLiteral str = new StringLiteral(StringLiteral, "'", StringOptions.AllowsDoubledQuote);

            IdentifierTerminal fieldRef = TerminalFactory.CreateSqlExtIdentifier(this, FieldReference);

            KeyTerm comma = this.ToTerm(",");
            KeyTerm not = this.ToTerm(Not);
            KeyTerm between = this.ToTerm(Between);

            Root = root;
            root.Rule = binaryExpression | inExpression | betweenExpression | likeExpression;

            // Listing tuple here is what lets parentheses group any sub-expression, including
            // nested comparisons.
            expression.Rule = term | binaryExpression | inExpression | betweenExpression | likeExpression | tuple;

            // The list needs at least one term, so IN () with nothing inside fails to parse.
            termList.Rule = MakePlusRule(termList, comma, term);

            term.Rule = fieldRef | str | number;
            tuple.Rule = "(" + expression + ")";
            binaryExpression.Rule = expression + binOp + expression;
            // The pattern side of LIKE must be a string literal; a field or number there is a
            // syntax error.
            likeExpression.Rule = (expression + Like + str) | (expression + not + Like + str);

            // AND and OR share binOp with the comparison operators, so logical joins are parsed as
            // binary expressions and only precedence separates them.
            binOp.Rule = ToTerm("=") | ">" | "<" | ">=" | "<=" | "<>" | "!=" | "!<" | "!>" | And | Or;
            // The AND inside BETWEEN is the same key term as the logical AND; the bounds are
            // limited to single terms so the parser can tell them apart.
            betweenExpression.Rule = expression + between + term + And + term;
            inExpression.Rule = (expression + In + "(" + termList + ")") | (expression + not + In + "(" + termList + ")");

            // Higher numbers bind tighter: comparisons, LIKE and IN first, then NOT, then AND,
            // then OR, so a = 1 OR b = 2 AND c = 3 groups the AND pair first.
            RegisterOperators(8, "=", ">", "<", ">=", "<=", "<>", "!=", "!<", "!>", Like, In);
            RegisterOperators(6, not);
            RegisterOperators(5, And);
            RegisterOperators(4, Or);

            // Commas and parentheses carry no meaning once parsed, so they are left out of the
            // tree.
            this.MarkPunctuation(",", "(", ")");

            // Transient nodes are replaced by their child, so the tree root is one of the named
            // expression keys and Validate can check its name.
            this.MarkTransient(term, expression, root, binOp, tuple);

            // binOp takes the precedence of the operator it wraps; without this flag the
            // registered precedences would not apply to binary expressions.
            binOp.SetFlag(TermFlags.InheritPrecedence);
        }

        /// <summary>
        /// Gets the structure matcher for filter input
        /// </summary>
        public override StructureMatcher StructureMatcher
        {
            get
            {
                // A new lexer is built on every read to look up the token ids of the parentheses.
                IronyLexer lexer = new IronyLexer(this);
                return new StructureMatcher()
                {
                    CanMatchSquareBraces = false,
                    CanMatchCurlyBraces = false,
                    CanMatchParentheses = true,
                    OpenParenthesisTokenId = lexer.GetTokenId("("),
                    CloseParenthesisTokenId = lexer.GetTokenId(")")
                };
            }
        }

        /// <summary>
        /// Gets the styles.
        /// </summary>
        public override HighlightingStyleRegistry DefaultStyleRegistry
        {
            get
            {
                return HighlightingStyles;
            }
        }

        /// <summary>
        /// Gets a new registry holding the highlighting styles of the filter grammar.
        /// </summary>
        internal static HighlightingStyleRegistry HighlightingStyles
        {
            get
            {
                // A new registry is built on every read, so changes made by one caller do not show
                // up in another.
                HighlightingStyleRegistry hsr = new HighlightingStyleRegistry();

                // Strings and numbers share one colour, and operators share theirs with
                // punctuation.
                hsr.Register(FilterGrammarTokenTagger.StringType, new HighlightingStyle(System.Windows.Media.Brushes.DarkRed));
                hsr.Register(FilterGrammarTokenTagger.NumberType, new HighlightingStyle(System.Windows.Media.Brushes.DarkRed));
                hsr.Register(FilterGrammarTokenTagger.KeywordType, new HighlightingStyle(System.Windows.Media.Brushes.Blue));
                hsr.Register(FilterGrammarTokenTagger.IdentifierType, new HighlightingStyle(System.Windows.Media.Brushes.DarkBlue));
                hsr.Register(FilterGrammarTokenTagger.OperatorType, new HighlightingStyle(System.Windows.Media.Brushes.Gray));
                hsr.Register(FilterGrammarTokenTagger.PunctuationType, new HighlightingStyle(System.Windows.Media.Brushes.Gray));
                hsr.Register(FilterGrammarTokenTagger.CommentType, new HighlightingStyle(System.Windows.Media.Brushes.Green));

                return hsr;
            }
        }
    }
}
