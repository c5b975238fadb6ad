using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.Common.Sql.Parsing
{
    /// <summary>
    /// list of all valid token IDs
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1028:EnumStorageShouldBeInt32", Justification = "Enum is storage space critical")]
    public enum SqlTokenId : byte
    {
        /// <summary>
        /// The underlying type is byte, so values must stay within 0..255. Members take implicit
        /// sequential values, so inserting one renumbers every member after it.
        /// </summary>
        Begin = 0,

        Case,

        CloseParenthesis,

        Comment,

        LineComment,

        Default,

        DocumentEnd,

        End,

        Function,

        PotentialFunction,

        Go,

        Identifier,

        Invalid,

        Left,

        LineTerminator,

        MultilineComment,

        Number,

        OpenParenthesis,

        Operator,

        Punctuation,

        RegionStart,

        RegionEnd,

        [SuppressMessage("Microsoft.Naming", "CA1700:DoNotNameEnumValuesReserved", Justification = "No really, a reserved word is a reserved word.")]
        ReservedWord,

        Rollback,

        Right,

        String,

        SystemVariable,

        Transaction,

        Cursor,

        Variable,

        WhiteSpace,

        /// <summary>
        /// This follows the last kind, so its value, 31, equals the number of kinds before it.
        /// </summary>
        Maximum,

        // The names below are the ones SqlWordIdentifier stores; each shares the value of the
        // kind it stands for, so Maximum still counts the distinct kinds.

        /// <summary>
        /// A keyword of the language: the same kind as <see cref="ReservedWord"/>.
        /// </summary>
        Keyword = ReservedWord,

        /// <summary>
        /// A built-in function: the same kind as <see cref="Function"/>.
        /// </summary>
        SystemFunction = Function,

        /// <summary>
        /// A built-in function that identifies a database object: the same kind as <see cref="Function"/>.
        /// </summary>
        SystemObject = Function,

        /// <summary>
        /// ROLLBACK, which starts a keyword group: the same kind as <see cref="Rollback"/>.
        /// </summary>
        KeywordGroupStart = Rollback,

        /// <summary>
        /// TRAN and TRANSACTION, which end a keyword group: the same kind as <see cref="Transaction"/>.
        /// </summary>
        KeywordGroupEnd = Transaction,

        // The names the script layout (GarbeNix.SqlEditor) reads: the same kinds under other names.
        NewLine = LineTerminator,
        Whitespace = WhiteSpace,
        MultiLineComment = MultilineComment,
        SingleLineComment = LineComment,
        CaseKeyword = Case,
        EndKeyword = End,
        Local = Variable,

        // Kinds the layout tells apart that the tokenizer never gives; they lie past Maximum so
        // that it still counts the kinds above.
        Tab = 32,
        LeadingComment = 33,
        DoubleSlashComment = 34,
        TripleSlashComment = 35
    }
}
