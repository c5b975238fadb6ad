/*
 * Captures the token, offset and editor behind a quick-info request. Contexts are compared by the
 * token's start offset alone, so two requests over the same token are equal even at different
 * offsets or in different editors. Two contexts with no token are also equal, and the operators
 * and hash code follow the same rule.
 */
namespace GarbeNix.SqlEditor.IntelliPrompt.QuickInfo
{
    using System;

    using ActiproSoftware.Text.Lexing;

    internal class QuickInfoContext : IEquatable<QuickInfoContext>
    {
        public IToken Token { get; private set; }

        public int Offset { get; private set; }

        public ISqlEditor Editor { get; private set; }

        public QuickInfoContext(IToken token, int offset, ISqlEditor editor)
        {
            this.Token = token;
            this.Offset = offset;
            this.Editor = editor;
        }

        public bool Equals(QuickInfoContext other)
        {
            if (ReferenceEquals(other, null))
            {
                return false;
            }

            if (other.Token == null && this.Token == null)
            {
                return true;
            }

            if (other.Token == null || this.Token == null)
            {
                return false;
            }

            // Offset and Editor are ignored here; tokens that both start at 12 match whatever
            // their length or kind.
            return other.Token.StartOffset == this.Token.StartOffset;
        }

        public override int GetHashCode()
        {
            if (this.Token == null)
            {
                return 0;
            }

            // Matches Equals: equal contexts share a start offset, and tokenless contexts all hash
            // to 0.
            return this.Token.StartOffset;
        }

        public override bool Equals(object obj)
        {
            return this.Equals(obj as QuickInfoContext);
        }

        public static bool operator ==(QuickInfoContext left, QuickInfoContext right)
        {
            if (ReferenceEquals(left, right))
            {
                return true;
            }

            // Both-null was already caught by the reference check, so here only left is null; a
            // null right is handled by Equals returning false.
            if (ReferenceEquals(left, null))
            {
                return false;
            }

            return left.Equals(right);
        }

        public static bool operator !=(QuickInfoContext left, QuickInfoContext right)
        {
            return !(left == right);
        }
    }
}
