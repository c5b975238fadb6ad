using System;
using ActiproSoftware.Text;
using GarbeNix.Common.Sql.Parsing;
using ParsedToken = GarbeNix.Common.Sql.Parsing.SqlToken;

namespace GarbeNix.SqlEditor.Tokenization
{
    /// <summary>
    /// Reads T-SQL tokens one at a time from a text buffer reader, through the
    /// <see cref="SqlStringTokenizer"/> of GarbeNix.Common.Sql, and moves the reader past each token.
    /// A word equal to the batch separator is a <see cref="SqlTokenId.Go"/> token; "--region" and
    /// "--endregion" comments are <see cref="SqlTokenId.RegionStart"/> and <see cref="SqlTokenId.RegionEnd"/>.
    /// </summary>
    internal class SqlLexicalParser
    {
        private readonly string _batchSeparator;
        private ITextBufferReader _reader;
        private SqlStringTokenizer _tokenizer;
        private int _baseOffset;
        private int _expectedOffset = -1;

        public SqlLexicalParser(string batchSeparator)
        {
            _batchSeparator = batchSeparator;
        }

        /// <summary>
        /// Returns the token at the reader's offset; at the end of the text, an empty
        /// <see cref="SqlTokenId.DocumentEnd"/> token.
        /// </summary>
        public SqlTokenData GetNextToken(ITextBufferReader reader)
        {
            if (reader == null)
                throw new ArgumentNullException("reader");

            int offset = reader.Offset;
            if (!ReferenceEquals(reader, _reader) || offset != _expectedOffset || _tokenizer == null)
            {
                // A new reader, or one moved by the caller: tokenize again from its offset.
                _reader = reader;
                _baseOffset = offset;
                _tokenizer = new SqlStringTokenizer(reader.GetSubstring(offset, reader.Length - offset));
            }

            ParsedToken token = _tokenizer.Next();
            if (token == null)
            {
                _expectedOffset = offset;
                return new SqlTokenData(offset, offset, SqlTokenId.DocumentEnd);
            }

            int start = _baseOffset + token.Offset;
            int end = start + token.Value.Length;
            reader.Offset = end;
            _expectedOffset = end;

            SqlTokenId kind = token.Kind;
            if (kind == SqlTokenId.LineComment)
            {
                // "--region name" and "--endregion" comments open and close a named fold.
                string comment = token.Value.Substring(2).TrimStart(' ', '\t', '#');
                if (comment.StartsWith("region", StringComparison.OrdinalIgnoreCase))
                    kind = SqlTokenId.RegionStart;
                else if (comment.StartsWith("endregion", StringComparison.OrdinalIgnoreCase))
                    kind = SqlTokenId.RegionEnd;
            }
            else if (!string.IsNullOrEmpty(_batchSeparator)
                && string.Equals(token.Value, _batchSeparator, StringComparison.OrdinalIgnoreCase))
            {
                kind = SqlTokenId.Go;
            }

            return new SqlTokenData(start, end, kind);
        }
    }
}
