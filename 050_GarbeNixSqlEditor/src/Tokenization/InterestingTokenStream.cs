using System;
using System.Diagnostics.CodeAnalysis;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using GarbeNix.SqlEditor.Helper;

namespace GarbeNix.SqlEditor.Tokenization
{
    /// <summary>
    /// Methods to read intersting tokens from a token stream, ignoring whitespace and text tokens.
    /// </summary>
    public static class InterestingTokenStream
    {
        #region Interesting Tokens

        private static readonly bool[] BoringTokens;

        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline", Justification = "Much clearer")]
        static InterestingTokenStream()
        {
            // Indexed by token id, so every SqlToken id must be below 32.
            BoringTokens = new bool[32];

            // StartOfFile counts as boring, so Read and ReadReverse never return it.
            BoringTokens[SqlToken.StartOfFile] = true;
            BoringTokens[SqlToken.WhiteSpace] = true;
            BoringTokens[SqlToken.LineBreak] = true;
            BoringTokens[SqlToken.Comment] = true;
            BoringTokens[SqlToken.CommentLine] = true;
            BoringTokens[SqlToken.CommentStart] = true;
            BoringTokens[SqlToken.CommentEnd] = true;
        }

        #endregion Interesting Tokens

        #region Read

        /// <summary>
        /// Read next interesting Token from the stream.
        /// </summary>
        /// <paramref name="reader"></paramref>
        /// <returns>Token or null at end stream</returns>
        /// <exception cref="InvalidCastException">does not derive from ITextSnapshotReader</exception>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Performance critical.")]
        public static IToken Read(ITextSnapshotReader reader)
        {
            // Returns null when the stream ends, even if only whitespace or comments remain.
            if (reader.IsAtSnapshotEnd) return null;

            IToken it = reader.ReadToken();
            while (BoringTokens[it.Id])
            {
                 if (reader.IsAtSnapshotEnd) return null;
                 it = reader.ReadToken();
            }
            return it;
        }

        /// <summary>
        /// Read next interesting Token before the stream.
        /// </summary>
        /// <paramref name="reader"></paramref>
        /// <returns>Token or null at start stream</returns>
        /// <exception cref="InvalidCastException">does not derive from ITextSnapshotReader</exception>
        public static IToken ReadReverse(ITextSnapshotReader reader)
        {
            // A null reader or one at offset 0 gives null, so backward walks stop at the start of
            // the document.
            if (null == reader || reader.Offset <= 0) return null;

            IToken token = reader.ReadTokenReverse();
            while (null != token && BoringTokens[token.Id] && reader.Offset > 0)
            {
                token = reader.ReadTokenReverse();
            }

            // A boring token can still be left if offset 0 was reached while skipping; it is
            // reported as null.
            if (null == token || reader.Offset < 0 || BoringTokens[token.Id])
            {
                return null;
            }

            return token;
        }

        #endregion Read

        #region Peek

        /// <summary>
        /// Peek next interesting Token from the stream.
        /// </summary>
        /// <paramref name="reader"></paramref>
        /// <returns>Token or null at end stream</returns>
        /// <exception cref="InvalidCastException">stream does not derive from ITextSnapshotReader</exception>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Performance critical.")]
        public static IToken Peek(ITextSnapshotReader reader)
        {
            return Peek(reader, Read);
        }

        /// <summary>
        /// Peek next interesting Token before the stream.
        /// </summary>
        /// <paramref name="reader"></paramref>
        /// <returns>Token or null at start stream</returns>
        /// <exception cref="InvalidCastException">stream does not derive from ITextSnapshotReader</exception>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Performance critical.")]
        public static IToken PeekReverse(ITextSnapshotReader reader)
        {
            return Peek(reader, ReadReverse);
        }

        /// <summary>
        /// Runs the selector and always restores the reader offset, even if the selector throws.
        /// </summary>
        private static T Peek<T> (ITextSnapshotReader reader, Func<ITextSnapshotReader, T> selector)
        {
            int curOffset = reader.Offset;
            try
            {
                return selector.Invoke(reader);
            }
            finally
            {
                reader.Offset = curOffset;
            }
        }

        #endregion Peek

        #region FindPreviousKeyword

        /// <summary>
        /// Find previous significant keyword in text starting from current position in the stream.
        /// The, string is returned in the same case in the original text.
        /// </summary>
        /// <paramref name="reader"></paramref>
        /// <returns>text of previous significant keyword or string.Empty</returns>
        /// <exception cref="InvalidCastException">does not derive from ITextSnapshotReader</exception>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Performance critical.")]
        public static string FindPreviousKeyword(ITextSnapshotReader reader)
        {
            // Returns the nearest preceding keyword, operator or constant, skipping identifiers
            // and other tokens. The reader offset is left unchanged.
            if (reader.Offset > 0)
            {
                return Peek(reader, r =>
                {
                    // scan back past any operators and certain key tokens
                    IToken it = reader.ReadTokenReverse();
                    IToken res = null;
                    // Stops at offset 0 without testing the token found there, so one at the
                    // document start is returned only if it was the first read.
                    while (it != null && reader.Offset > 0)
                    {
                        if (it.Id == SqlToken.SpecialKeyword
                            || it.Id == SqlToken.Operator
                            || it.Id == SqlToken.Constant
                            || it.Id == SqlToken.ConstantDateTime
                            || it.Id == SqlToken.ConstantString)
                        {
                            break;
                        }
                        it = reader.ReadTokenReverse();
                    }
                    if (it != null)
                    {
                        if (it.Id == SqlToken.SpecialKeyword
                        || it.Id == SqlToken.Operator
                        || it.Id == SqlToken.Constant
                        || it.Id == SqlToken.ConstantDateTime
                        || it.Id == SqlToken.ConstantString)
                        {
                            res = it;
                        }
                    }

                    if (res == null)
                    {
                        return string.Empty;
                    }

                    return CodeDocumentExtensions.GetSafeSubstring(reader.Snapshot, res.TextRange);
                });
            }

            return string.Empty;
        }

        #endregion FindPreviousKeyword
        
        /// <summary>
        /// Indicates whether the token is interesting.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Performance critical.")]
        public static bool IsInteresting(this IToken token)
        {
            return !BoringTokens[token.Id];
        }
    }
}
