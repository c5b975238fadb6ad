using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing.Implementation;
using GarbeNix.Common.Sql.Parsing;

namespace GarbeNix.SqlEditor.Tokenization
{
    /// <summary>
    /// Implements an IToken for the TSQL language.
    /// </summary>
    internal class SqlToken : TokenBase
    {
        // The ids of the token kinds that the token streams test for, as the lexer gives them
        // (GarbeNix.Common.Sql.Parsing.SqlTokenId). No token carries StartOfFile: it is the id
        // past the last kind.
        public const int StartOfFile = (int) SqlTokenId.Maximum;
        public const int WhiteSpace = (int) SqlTokenId.WhiteSpace;
        public const int LineBreak = (int) SqlTokenId.LineTerminator;
        public const int Comment = (int) SqlTokenId.Comment;
        public const int CommentLine = (int) SqlTokenId.LineComment;
        public const int CommentStart = (int) SqlTokenId.MultilineComment;
        public const int CommentEnd = (int) SqlTokenId.MultilineComment;
        public const int SpecialKeyword = (int) SqlTokenId.ReservedWord;
        public const int Keyword = (int) SqlTokenId.ReservedWord;
        public const int Operator = (int) SqlTokenId.Operator;
        public const int Constant = (int) SqlTokenId.Number;
        public const int ConstantString = (int) SqlTokenId.String;
        public const int ConstantDateTime = (int) SqlTokenId.String;

        /// <summary>
        /// Creates the token that the lexer read, with its positions in the snapshot.
        /// </summary>
        public SqlToken(SqlTokenData data, ITextSnapshot snapshot)
            : base(data.StartOffset, data.EndOffset - data.StartOffset,
                   snapshot.OffsetToPosition(data.StartOffset), snapshot.OffsetToPosition(data.EndOffset))
        {
            Id = (int) data.TokenId;
        }

        /// <summary>
        /// The only member that differs from the base token.
        /// </summary>
        public override int Id { get; }
    }
}
