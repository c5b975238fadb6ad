using System.Collections.Generic;
using GarbeNix.Common.Sql.Parsing;
using GarbeNix.DocumentGen.Enumerations;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// Turns SQL text into styled spans, one per token, in the order the tokenizer returns them.
    /// </summary>
    public class SqlCodeHighlighter : ICodeHighlighter
    {
        /// <summary>
        /// Every token kind the tokenizer can produce must have an entry here, because the lookup
        /// below uses the indexer and a missing kind throws KeyNotFoundException while the spans
        /// are being enumerated.
        /// </summary>
        static readonly Dictionary<SqlTokenId, HighlightingStyle> HighlightingStyles = new Dictionary<SqlTokenId,HighlightingStyle>()
        {
            {SqlTokenId.All, HighlightingStyle.Keyword},
            {SqlTokenId.And, HighlightingStyle.Keyword},
            {SqlTokenId.Asterisk, HighlightingStyle.Operator},
            {SqlTokenId.BlockComment, HighlightingStyle.Comment},
            {SqlTokenId.BlockCommentStart, HighlightingStyle.Comment},
            {SqlTokenId.BlockCommentEnd, HighlightingStyle.Unknown},
            {SqlTokenId.BlockCommentBody, HighlightingStyle.Unknown},
            {SqlTokenId.Bits, HighlightingStyle.Keyword},
            {SqlTokenId.Cast, HighlightingStyle.Function},
            {SqlTokenId.CharIndex, HighlightingStyle.Function},
            {SqlTokenId.Commit, HighlightingStyle.Keyword},
            {SqlTokenId.Comment, HighlightingStyle.Identifier},
            {SqlTokenId.Convert, HighlightingStyle.Unknown},
            {SqlTokenId.Count, HighlightingStyle.Keyword},
            {SqlTokenId.DateTime, HighlightingStyle.Unknown},
            {SqlTokenId.DateTime2, HighlightingStyle.Comment},
            {SqlTokenId.Decimal, HighlightingStyle.Number},
            {SqlTokenId.Execute, HighlightingStyle.Operator},
            {SqlTokenId.Equal, HighlightingStyle.Operator},
            {SqlTokenId.Exists, HighlightingStyle.Operator},
            {SqlTokenId.Float, HighlightingStyle.Keyword},
            {SqlTokenId.From, HighlightingStyle.Keyword},
            {SqlTokenId.Identity, HighlightingStyle.Keyword},
            {SqlTokenId.InterrogationMark, HighlightingStyle.Keyword},
            {SqlTokenId.IntoTable, HighlightingStyle.Keyword},
            {SqlTokenId.IsNull, HighlightingStyle.String},
            {SqlTokenId.OpenParenthesis, HighlightingStyle.Identifier},
            {SqlTokenId.Order, HighlightingStyle.Keyword},
            {SqlTokenId.OrderBy, HighlightingStyle.Keyword},
            {SqlTokenId.Insert, HighlightingStyle.Identifier},
            {SqlTokenId.Int, HighlightingStyle.Unknown},
            {SqlTokenId.Integer, HighlightingStyle.Unknown}
        };
	    
        public string TypeIdentifier
        {
            get 
            { 
                return "SQL";
            }
        }

        /// <summary>
        /// Lazy: nothing is tokenized until the result is enumerated, so a tokenizer or lookup
        /// failure surfaces at the caller's loop, not at this call. Enumerating twice tokenizes the
        /// input twice.
        /// </summary>
        public IEnumerable<TextSpan> GetFormattedTextSpans(string input)
        {
            var parser = new SqlStringTokenizer(input);
            SqlToken token;

            // The tokenizer signals the end of input by returning null.
            while ((token = parser.Next()) != null)
            {
                yield return new TextSpan(HighlightingStyles[token.Kind], token.Value);
            }
        }
    }
}
