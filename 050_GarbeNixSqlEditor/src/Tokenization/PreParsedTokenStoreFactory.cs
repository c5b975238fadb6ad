using System;
using System.Collections.Generic;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Lexing.Implementation;
using GarbeNix.SqlEditor;
using GarbeNix.SqlEditor.Helper;
using ActiproSoftware.Text.Utility;

namespace GarbeNix.SqlEditor.Tokenization
{
    /// <summary>
    /// Provides a method to create a PreParsedTokenStore from a given ITextSnapshot.
    /// </summary>
    internal static class PreParsedTokenStoreFactory
    {
        /// <summary>
        /// Creates a <see cref="PreParsedTokenStore"/> from the specified snapshot. The snapshot
        /// is parsed backwards to the last batch delimiter reached to create a finite list of
        /// tokens. The returned <see cref="PreParsedTokenStore"/> may be used as a TokenStorageProvider
        /// in the IParser.Parse() methods.
        /// </summary>
        /// <param name="snapshot">The snapshot from which to create the PreParsedTokenStore.</param>
        /// <param name="caretOffset">The offset from which the snapshot is read backwards.</param>
        public static PreParsedTokenStore CreatePreParsedBatchStartStore(ITextSnapshot snapshot, int caretOffset)
        {
            ITextSnapshotReader reader = snapshot.GetReader(caretOffset);
            List<TokenStorage> tokens = new List<TokenStorage>();
            IToken token = InterestingTokenStream.ReadReverse(reader);
            while (token != null)
            {
                // The separator itself is not stored, so the batch starts at the first token after
                // it. With no separator, the loop runs until the reader returns null.
                if (token.Id == (int)PredefinedLexicalTokenKeys.BatchSeparator)
                {
                    // batch id -> 10
                    break;
                }
                // Store the lexical token
                tokens.Add(new TokenStorage(snapshot.GetSafeSubstring(token.TextRange), token));
                token = InterestingTokenStream.ReadReverse(reader);
            }
            // Tokens were collected walking backwards from the caret, so reversing puts them back
            // in document order before they are handed to the parser.
            tokens.Reverse();
            // The caret offset is passed on with the tokens.
            return new PreParsedTokenStore(new CursorReferencedTokenStore(tokens, caretOffset));
        }
    }
}
