/*
 * A small record of one lexer token: its text, its range and a coarse TokenWordType category. The
 * token-based constructor maps the lexer's token id through a fixed table, and ids not in the
 * table become Unknown. The other constructor takes the category directly, as VariableFinder does
 * for its placeholder past the end of a list. IsComplete tells whether a string literal or
 * delimited identifier already has its closing quote or bracket.
 */
namespace GarbeNix.SqlEditor.Tokenization
{
    using System;
    using System.Collections.Generic;
    using ActiproSoftware.Text;
    using ActiproSoftware.Text.Lexing;

    public class TokenStorage
    {
        /// <summary>
        /// Several ids map to the same category. The table is only read, never changed after
        /// construction.
        /// </summary>
        private static readonly Dictionary<int, TokenWordType> WordTypes = new Dictionary<int, TokenWordType>
        {
            { 0, TokenWordType.Begin },
            { 2, TokenWordType.CloseParenthesis },
            { 3, TokenWordType.CommentDefault },
            { 15, TokenWordType.CommentDefault },
            { 5, TokenWordType.Default },
            { 6, TokenWordType.Unknown },
            { 7, TokenWordType.End },
            { 8, TokenWordType.Function },
            { 9, TokenWordType.Function },
            { 10, TokenWordType.Go },
            { 11, TokenWordType.Identifier },
            { 12, TokenWordType.Unknown },
            { 13, TokenWordType.Function },
            { 14, TokenWordType.LineTerminator },
            { 16, TokenWordType.Number },
            { 17, TokenWordType.OpenParenthesis },
            { 18, TokenWordType.Operator },
            { 19, TokenWordType.Punctuation },
            { 20, TokenWordType.RegionStart },
            { 21, TokenWordType.EndRegionStart },
            { 22, TokenWordType.ReservedWord },
            { 27, TokenWordType.ReservedWord },
            { 28, TokenWordType.ReservedWord },
            { 23, TokenWordType.ReservedWord },
            { 1, TokenWordType.ReservedWord },
            { 24, TokenWordType.Function },
            { 25, TokenWordType.StringDefault },
            { 26, TokenWordType.SystemVariable },
            { 29, TokenWordType.Variable },
            { 30, TokenWordType.WhiteSpace }
        };

        public TokenWordType WordType
        {
            get;
            private set;
        }

        public string Text
        {
            get;
            private set;
        }

        public TextRange Range
        {
            get;
            private set;
        }

        public TokenStorage(string text, TextRange range, TokenWordType wordType)
        {
            // Null text becomes empty, so IsComplete and ToString never see null.
            Text = text ?? string.Empty;
            Range = range;
            WordType = wordType;
        }

        public TokenStorage(string text, IToken token)
        {
            if (token == null)
            {
                throw new ArgumentNullException("token");
            }

            Text = text ?? string.Empty;
            Range = token.TextRange;
            TokenWordType wordType;
            if (!WordTypes.TryGetValue(token.Id, out wordType))
            {
                wordType = TokenWordType.Unknown;
            }

            WordType = wordType;
        }

        public bool IsComplete
        {
            get
            {
                // A string needs a closing quote and more than one character. So a lone "'" or
                // 'abc is incomplete, while '' and 'abc' are complete.
                if (WordType == TokenWordType.StringDefault)
                {
                    return Text.EndsWith("'", StringComparison.Ordinal) && Text.Length > 1;
                }

                if (WordType != TokenWordType.Identifier)
                {
                    return true;
                }

                // A bracketed identifier needs its closing bracket: [abc is incomplete, [abc] is
                // complete.
                if (Text.StartsWith("[", StringComparison.Ordinal) && !Text.EndsWith("]", StringComparison.Ordinal))
                {
                    return false;
                }

                // Identifiers without a leading double quote are always complete. A double-quoted
                // one needs more than one character and a closing quote, so a lone " is
                // incomplete.
                if (!Text.StartsWith("\"", StringComparison.Ordinal))
                {
                    return true;
                }

                if (Text.Length <= 1)
                {
                    return false;
                }

                return Text.EndsWith("\"", StringComparison.Ordinal);
            }
        }

        public override string ToString()
        {
            // Debug text, for example "@x (Variable)".
            return Text + " (" + WordType + ")";
        }
    }
}
