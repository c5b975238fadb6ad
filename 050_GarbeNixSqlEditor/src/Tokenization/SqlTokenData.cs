using GarbeNix.Common.Sql.Parsing;

namespace GarbeNix.SqlEditor.Tokenization
{
    /// <summary>
    /// Represents token lexer language specific token data that is independent of an <see cref="ISqlTokenFactory"/>.
    /// </summary>
    public struct SqlTokenData
    {
        public SqlTokenData(int startOffset, int endOffset, SqlTokenId tokenId) : this()
        {
            StartOffset = startOffset;
            EndOffset = endOffset;
            TokenId = tokenId;
        }

        /// <summary>
        /// Gets the zero-based offset the token starts at.
        /// </summary>
        public int StartOffset { get; private set; }

        /// <summary>
        /// Gets the zero-based offset the token ends at.
        /// </summary>
        public int EndOffset { get; private set; }

        /// <summary>
        /// Gets the id of the token.
        /// </summary>
        public SqlTokenId TokenId { get; private set; }

        /// <summary>
        /// Two tokens are equal only when start, end and id all match.
        /// </summary>
        public bool Equals(SqlTokenData other)
        {
            return (other.StartOffset == StartOffset) && (other.EndOffset == EndOffset) &&
                   (other.TokenId == TokenId);
        }

        public override int GetHashCode()
        {
            // Only the low byte of the token id takes part in the hash, so ids differing above it
            // collide, but equality still compares the full id.
            return StartOffset ^ EndOffset ^ (byte) TokenId;
        }

        public override bool Equals(object obj)
        {
            return obj is SqlTokenData && Equals((SqlTokenData) obj);
        }

        public static bool operator ==(SqlTokenData left, SqlTokenData right)
        {
            return left.Equals(right);
        }

        public static bool operator !=(SqlTokenData left, SqlTokenData right)
        {
            return !(left == right);
        }
    }
}
