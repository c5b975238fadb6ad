/*
 * Extension that reads tokens forward from a reader's current position and keeps those the
 * interesting-token filter accepts, together with their text. It wraps them in a pre-parsed store
 * whose cursor reference is the end offset of the last kept token.
 */
using System.Collections.Generic;
using System.Linq;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.Helper
{
    internal static class BatchParser
    {
        public static PreParsedTokenStore ParseBatch(this ITextSnapshotReader reader)
        {
            var tokenList = new List<TokenStorage>();
            while (!reader.IsAtSnapshotEnd)
            {
                IToken token = reader.ReadToken();
                if (token == null)
                {
                    break;
                }
                if (InterestingTokenStream.IsInteresting(token))
                {
                    tokenList.Add(new TokenStorage(reader.Snapshot.GetSafeSubstring(token.TextRange), token));
                }
                // A reserved keyword ends the batch only once something is kept. The keyword
                // itself has already been added above if it is interesting.
                if (token.Id == (int)SqlLexerTokenId.KeywordReserved && tokenList.Count > 0)
                {
                    return new PreParsedTokenStore(
                        new CursorReferencedTokenStore(tokenList, tokenList.Last().Range.EndOffset));
                }
            }
            // Returns null rather than an empty store when nothing was kept.
            if (tokenList.Count == 0)
            {
                return null;
            }
            return new PreParsedTokenStore(new CursorReferencedTokenStore(tokenList, tokenList.Last().Range.EndOffset));
        }
    }
}
