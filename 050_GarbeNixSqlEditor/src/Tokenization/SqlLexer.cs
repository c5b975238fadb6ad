using System;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Utility;
using GarbeNix.SqlEditor.EditorServices.Outlining;
using GarbeNix.SqlEditor.Helper;

namespace GarbeNix.SqlEditor.Tokenization
{
    /// <summary>
    /// Implements a lexical analyzer for the 'TSQL' language.
    /// </summary>
    internal class SqlLexer : ILexer, IKeyedObject
    {
        /// <summary>
        /// One parser instance is reused for every Parse call on this lexer.
        /// </summary>
        private readonly SqlLexicalParser _parser;
        /// <summary>
        /// Passed to the parser as the text that separates batches.
        /// </summary>
        private const string BatchSeparator = "GO";

        public string Key
        {
            get { return "GarbeNix.Sql.Lexer"; }
        }

        /// <summary>
        /// Creates a new instance of the SqlLexer class.
        /// </summary>
        public SqlLexer()
        {
            TokenIdProvider = new SqlTokenIdProvider();
            _parser = new SqlLexicalParser(BatchSeparator);
        }

        /// <summary>
        /// Parses the specified snapshot range and informs the consumer of the parse results via callback methods on the associated parse target.
        /// </summary>
        /// <param name="snapshotRange">The <see cref="TextSnapshotRange"/> to parse.</param>
        /// <param name="parseTarget">The <see cref="ILexerTarget"/> that will receive notifications of parsing events.</param>
        /// <returns>A <see cref="TextRange"/> indicating the offset and length of the text that was actually parsed.  This may be smaller than the range specified if the consumer requested to stop parsing.</returns>
        public TextRange Parse(TextSnapshotRange snapshotRange, ILexerTarget parseTarget)
        {
            if (parseTarget == null)
                throw new ArgumentNullException("parseTarget");

            int startOffset = snapshotRange.StartOffset;

            // The target may move the start offset back, so reading begins at the adjusted value
            // and the returned range starts there too.
            parseTarget.OnPreParse(ref startOffset);

            var snapshot = snapshotRange.Snapshot;
            ITextBufferReader reader = snapshot.GetReader(startOffset).BufferReader;
            bool parseNextToken = true;

            var tokenTrackers = snapshotRange.Snapshot.Document.GetTokenTrackers();
            // When the document has no token trackers, a no-op action is used so the loop need not
            // test for null on every token.
            Action<IToken> tracker = tokenTrackers == null
                                         ? (Action<IToken>) _defaultTrackTokenAction
                                         : x => tokenTrackers.TrackToken(snapshot, x);

            while (parseNextToken)
            {
                SqlTokenData nextToken = _parser.GetNextToken(reader);
                // Empty tokens are neither reported nor tracked, but the loop still runs on until
                // the reader reaches the end.
                if (nextToken.EndOffset > nextToken.StartOffset)
                {
                    // Create a new token implementation
                    var token = new SqlToken(nextToken, snapshot);

                    // Report the token and test if the parse opration should continue
                    parseNextToken = parseTarget.OnTokenParsed(token, null);
                    // The token is tracked even when the target has just asked to stop.
                    tracker(token);
                }
                // Ends the loop at the end of the text even if the target wants more tokens.
                if (reader.IsAtEnd)
                    parseNextToken = false;
            }

            // On post parse
            parseTarget.OnPostParse(reader.Offset);

            // Return the length of the range
            return new TextRange(startOffset, reader.Offset);
        }

        public ITokenIdProvider TokenIdProvider { get; private set; }

        private readonly Action<IToken> _defaultTrackTokenAction =
            (_) => { };
    }
}
