/*
 * Turns SQL source text into a sequence of styled text spans. A SqlStringTokenizer splits the
 * input, and each token's kind is looked up in a fixed table to pick its highlighting style. Spans
 * are produced lazily, one per token, in the order the tokenizer returns them.
 */
using System.Collections.Generic;
using GarbeNix.Common.Sql.Parsing;
using GarbeNix.DocumentGen.Enumerations;

namespace GarbeNix.DocumentGen
{
    public class SqlCodeHighlighter : ICodeHighlighter
    {
        /// <summary>
        /// Every token kind the tokenizer can return needs an entry here, because the indexer in
        /// GetFormattedTextSpans throws KeyNotFoundException for a missing one. Whitespace, line
        /// terminators and invalid tokens map to Unknown rather than being left out, so they still
        /// yield spans.
        /// </summary>
        static readonly Dictionary<SqlTokenId, HighlightingStyle> HighlightingStyles = new Dictionary<SqlTokenId,HighlightingStyle>()
        {
            {SqlTokenId.Begin, HighlightingStyle.Keyword},
            {SqlTokenId.Case, HighlightingStyle.Keyword},
            {SqlTokenId.CloseParenthesis, HighlightingStyle.Operator},
            {SqlTokenId.Comment, HighlightingStyle.Comment},
            {SqlTokenId.LineComment, HighlightingStyle.Comment},
            {SqlTokenId.Default, HighlightingStyle.Keyword},
            {SqlTokenId.DocumentEnd, HighlightingStyle.Unknown},
            {SqlTokenId.End, HighlightingStyle.Keyword},
            {SqlTokenId.Function, HighlightingStyle.Function},
            {SqlTokenId.PotentialFunction, HighlightingStyle.Function},
            {SqlTokenId.Go, HighlightingStyle.Keyword},
            {SqlTokenId.Identifier, HighlightingStyle.Identifier},
            {SqlTokenId.Invalid, HighlightingStyle.Unknown},
            {SqlTokenId.Left, HighlightingStyle.Keyword},
            {SqlTokenId.LineTerminator, HighlightingStyle.Unknown},
            {SqlTokenId.MultilineComment, HighlightingStyle.Comment},
            {SqlTokenId.Number, HighlightingStyle.Number},
            {SqlTokenId.OpenParenthesis, HighlightingStyle.Operator},
            {SqlTokenId.Operator, HighlightingStyle.Operator},
            {SqlTokenId.Punctuation, HighlightingStyle.Operator},
            {SqlTokenId.RegionStart, HighlightingStyle.Comment},
            {SqlTokenId.RegionEnd, HighlightingStyle.Comment},
            {SqlTokenId.ReservedWord, HighlightingStyle.Keyword},
            {SqlTokenId.Rollback, HighlightingStyle.Keyword},
            {SqlTokenId.Right, HighlightingStyle.Keyword},
            {SqlTokenId.String, HighlightingStyle.String},
            {SqlTokenId.SystemVariable, HighlightingStyle.Identifier},
            {SqlTokenId.Transaction, HighlightingStyle.Keyword},
            {SqlTokenId.Cursor, HighlightingStyle.Keyword},
            {SqlTokenId.Variable, HighlightingStyle.Identifier},
            {SqlTokenId.WhiteSpace, HighlightingStyle.Unknown}
        };
	    
        public string TypeIdentifier
        {
            get 
            { 
                // Fixed tag for the language this highlighter handles.
                return "SQL";
            }
        }

        public IEnumerable<TextSpan> GetFormattedTextSpans(string input)
        {
            // Because this is an iterator, none of it runs until enumeration starts, and each new
            // enumeration builds a fresh tokenizer over the same input.
            var parser = new SqlStringTokenizer(input);
            SqlToken token;

            // A null token ends the sequence, and any token returned before it, DocumentEnd
            // included, is yielded.
            while ((token = parser.Next()) != null)
            {
                // For example, a Number token with value "42" yields a span of style Number and
                // text "42".
                yield return new TextSpan(HighlightingStyles[token.Kind], token.Value);
            }
        }
    }
}
