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
        /// This is the last member, so its value, 31, equals the number of members before it.
        /// </summary>
        Maximum
    }
}
