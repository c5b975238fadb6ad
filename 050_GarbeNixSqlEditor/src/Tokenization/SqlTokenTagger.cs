/*
 * Maps each lexer token id to one of eleven shared classification types for the base TokenTagger.
 * A static constructor builds the styles once and fills a 31-slot table indexed by SqlTokenId, and
 * ClassifyToken then needs a single array lookup per token. Several ids share a style: Begin, Case
 * and Cursor all use ReservedWordStyle, while parentheses, whitespace and Invalid use
 * DefaultStyle.
 */
#define CODE_ANALYSIS
using System.Diagnostics.CodeAnalysis;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Tagging.Implementation;
using GarbeNix.Common.Sql.Parsing;

namespace GarbeNix.SqlEditor.Tokenization
{
    /// <summary>
    /// Represents an ITokenTagger for the TSQL language.
    /// </summary>
    public class SqlTokenTagger : TokenTagger
    {
        /// <summary>
        /// Indexed directly by token id and filled only in the static constructor; every later
        /// access is a read.
        /// </summary>
        private static readonly ClassificationType[] ClassificationTypes;

        /// <summary>
        /// SuppressMessageAttribute is compiled in only when CODE_ANALYSIS is defined, which the
        /// #define at the top of the file guarantees. The suppression lets the table be built in an
        /// explicit static constructor instead of inline initializers.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline", Justification = "Much clearer")]
        static SqlTokenTagger()
        {
            ClassificationTypes = new ClassificationType[31];
            // Each style object is created once here, so every tagger instance hands out the same
            // ClassificationType objects.
            DefaultStyle = new ClassificationType("DefaultStyle");
            ReservedWordStyle = new ClassificationType("ReservedWordStyle");
            FunctionStyle = new ClassificationType("FunctionStyle");
            OperatorStyle = new ClassificationType("OperatorStyle");
            NumberStyle = new ClassificationType("NumberStyle");
            StringStyle = new ClassificationType("StringStyle");
            CommentStyle = new ClassificationType("CommentStyle");
            VariableStyle = new ClassificationType("VariableStyle");
            SystemVariableStyle = new ClassificationType("SystemVariableStyle");
            IdentifierStyle = new ClassificationType("IdentifierStyle");
            // RefactoringHighlightStyle gets no slot in the table below, so ClassifyToken never
            // returns it; it is reachable only through its property.
            RefactoringHighlightStyle = new ClassificationType("RefactoringHighlightStyle");

            // Slots left unassigned stay null, which leaves tokens of those ids unclassified.
            // Indexed by the editor lexer's ids (GarbeNix.Common.Sql.Parsing.SqlTokenId, 0 to 30).
            ClassificationTypes[(int) SqlTokenId.Begin] = ReservedWordStyle;
            ClassificationTypes[(int) SqlTokenId.Case] = ReservedWordStyle;
            ClassificationTypes[(int) SqlTokenId.End] = ReservedWordStyle;
            ClassificationTypes[(int) SqlTokenId.Go] = ReservedWordStyle;
            ClassificationTypes[(int) SqlTokenId.Left] = ReservedWordStyle;
            ClassificationTypes[(int) SqlTokenId.Right] = ReservedWordStyle;
            ClassificationTypes[(int) SqlTokenId.ReservedWord] = ReservedWordStyle;
            ClassificationTypes[(int) SqlTokenId.Rollback] = ReservedWordStyle;
            ClassificationTypes[(int) SqlTokenId.Transaction] = ReservedWordStyle;
            ClassificationTypes[(int) SqlTokenId.Cursor] = ReservedWordStyle;
            // DefaultStyle covers the Default id and the structural or invalid tokens:
            // parentheses, punctuation, line terminators, whitespace and Invalid.
            ClassificationTypes[(int) SqlTokenId.Default] = DefaultStyle;
            ClassificationTypes[(int) SqlTokenId.CloseParenthesis] = DefaultStyle;
            ClassificationTypes[(int) SqlTokenId.OpenParenthesis] = DefaultStyle;
            ClassificationTypes[(int) SqlTokenId.Punctuation] = DefaultStyle;
            ClassificationTypes[(int) SqlTokenId.LineTerminator] = DefaultStyle;
            ClassificationTypes[(int) SqlTokenId.WhiteSpace] = DefaultStyle;
            ClassificationTypes[(int) SqlTokenId.Invalid] = DefaultStyle;
            // RegionStart and RegionEnd share CommentStyle, so region markers are classified the
            // same as ordinary comments.
            ClassificationTypes[(int) SqlTokenId.Comment] = CommentStyle;
            ClassificationTypes[(int) SqlTokenId.LineComment] = CommentStyle;
            ClassificationTypes[(int) SqlTokenId.MultilineComment] = CommentStyle;
            ClassificationTypes[(int) SqlTokenId.RegionStart] = CommentStyle;
            ClassificationTypes[(int) SqlTokenId.RegionEnd] = CommentStyle;
            // PotentialFunction gets the same style as a confirmed Function.
            ClassificationTypes[(int) SqlTokenId.Function] = FunctionStyle;
            ClassificationTypes[(int) SqlTokenId.PotentialFunction] = FunctionStyle;
            ClassificationTypes[(int) SqlTokenId.Identifier] = IdentifierStyle;
            ClassificationTypes[(int) SqlTokenId.Number] = NumberStyle;
            ClassificationTypes[(int) SqlTokenId.Operator] = OperatorStyle;
            ClassificationTypes[(int) SqlTokenId.String] = StringStyle;
            ClassificationTypes[(int) SqlTokenId.SystemVariable] = SystemVariableStyle;
            ClassificationTypes[(int) SqlTokenId.Variable] = VariableStyle;
        }

        /// <summary>
        /// These style properties are set only by the static constructor, and their private setters
        /// stop outside code from replacing a shared style.
        /// </summary>
        public static ClassificationType DefaultStyle { get; private set; }

        public static ClassificationType ReservedWordStyle { get; private set; }

        public static ClassificationType FunctionStyle { get; private set; }

        public static ClassificationType OperatorStyle { get; private set; }

        public static ClassificationType NumberStyle { get; private set; }

        public static ClassificationType StringStyle { get; private set; }

        public static ClassificationType CommentStyle { get; private set; }

        public static ClassificationType VariableStyle { get; private set; }

        public static ClassificationType SystemVariableStyle { get; private set; }

        public static ClassificationType IdentifierStyle { get; private set; }

        public static ClassificationType RefactoringHighlightStyle { get; private set; }

        /// <summary>
        /// Creates a new instance of the SqlTokenTagger class.
        /// </summary>
        /// <param name="document">The <see cref="ICodeDocument"/> that the tagger will be associated with.</param>
        /// <exception cref="ArgumentNullException"><em>document</em> is a null reference (<b>Nothing</b> in Visual Basic).</exception>
        public SqlTokenTagger(ICodeDocument document)
            : base(document)
        {
        }

        /// <summary>
        /// Returns null for a null token and for an id whose slot was left empty. The token's id
        /// must lie in 0 to 30, the bounds of ClassificationTypes, because it is used as the index
        /// without a range check.
        /// </summary>
        public override IClassificationType ClassifyToken(IToken token)
        {
            return token == null ? null : ClassificationTypes[token.Id]; 
        }
    }
}
