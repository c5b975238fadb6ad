using GarbeNix.Common.Sql.Parsing;

namespace GarbeNix.SqlEditor
{
    /// <summary>
    /// The ids of the editor lexer's tokens that refactorings test for; each is the
    /// <see cref="SqlTokenId"/> kind the lexer gives such a token.
    /// </summary>
    public enum SqlLexerTokenId
    {
        Identifier = SqlTokenId.Identifier,
        KeywordReserved = SqlTokenId.ReservedWord,
        Operator = SqlTokenId.Operator,
        Variable = SqlTokenId.Variable
    }

    /// <summary>
    /// The ids of the editor lexer's tokens that batch navigation looks for: the batch separator
    /// and the line break.
    /// </summary>
    public enum SqlKeyword
    {
        Go = SqlTokenId.Go,
        LineBreak = SqlTokenId.LineTerminator
    }

    /// <summary>Editor lexer token ids that the outlining token trackers follow.</summary>
    public enum PlSql
    {
        RollbackKeyword = SqlTokenId.Rollback,
        GoBatchKeyword = SqlTokenId.Go,
        CursorKeyword = SqlTokenId.Cursor,
        IdentifierOrKeyword = SqlTokenId.Identifier
    }

    /// <summary>Editor lexer token ids inside which no member list opens (a line comment runs to the line end).</summary>
    public enum SqlEditSqlToken
    {
        StringLiteral = SqlTokenId.String,
        Comment = SqlTokenId.LineComment,
        BatchSeparator = SqlTokenId.Go
    }

    /// <summary>The editor lexer's id of the batch separator.</summary>
    public enum PredefinedLexicalTokenKeys
    {
        BatchSeparator = SqlTokenId.Go
    }

    /// <summary>Editor lexer token ids, as the int values that tokens carry.</summary>
    public static class SqlTokenType
    {
        public const int Identifier = (int)SqlTokenId.Identifier;
        public const int Variable = (int)SqlTokenId.Variable;
        public const int Whitespace = (int)SqlTokenId.WhiteSpace;
    }

    /// <summary>Editor lexer ids of the parentheses, as the int values that tokens carry.</summary>
    public static class LanguageSyntaxTokenType
    {
        public const int OParen = (int)SqlTokenId.OpenParenthesis;
        public const int CParen = (int)SqlTokenId.CloseParenthesis;
    }

    /// <summary>
    /// Editor lexer token ids that outlining and brace matching test for. SET, NOCOUNT and the
    /// square brackets have no token kind of their own (the lexer reads them as a keyword and as
    /// part of an identifier), so their ids lie past the last kind and no token carries them.
    /// </summary>
    public enum TSqlTokenType
    {
        GO = SqlTokenId.Go,
        Begin = SqlTokenId.Begin,
        End = SqlTokenId.End,
        MultilineComment = SqlTokenId.MultilineComment,
        LeftParenthesis = SqlTokenId.OpenParenthesis,
        RightParenthesis = SqlTokenId.CloseParenthesis,
        Set = SqlTokenId.Maximum + 1,
        NoCount = SqlTokenId.Maximum + 2,
        RightSquareBracket = SqlTokenId.Maximum + 3,
        LeftSquareBracket = SqlTokenId.Maximum + 4
    }

    /// <summary>Editor lexer ids of the region comments that open and close a named fold.</summary>
    public enum TokenType
    {
        RegularBlockCommentStart = SqlTokenId.RegionStart,
        RegularBlockCommentEnd = SqlTokenId.RegionEnd
    }
}
