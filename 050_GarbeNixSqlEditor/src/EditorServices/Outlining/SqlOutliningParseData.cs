/*
 * Lexes a whole snapshot once, from offset 0 to its end, and produces outlining nodes plus
 * GO-separated batches of interesting tokens. Parse keeps three stacks: SET tokens (except SET
 * NOCOUNT), BEGIN tokens, and regular block comment starts. END and block comment end tokens pop
 * these stacks to emit nodes, while each multiline comment token becomes a node directly. Openers
 * still unmatched at the end produce nothing. Nodes are exposed by enumeration for
 * SqlOutliningSource, and calling Parse again on the same instance appends to the earlier results.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining.Implementation;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.EditorServices.Outlining
{
    internal class SqlOutliningParseData : IEnumerable<OutliningNode>
    {
        private static readonly OutliningNodeDefinition RegionDefinition = new RegionOutliningNodeDefinition();

        private static readonly OutliningNodeDefinition MultiLineCommentDefinition = new OutliningNodeDefinition("MultiLineComment")
        {
            DefaultCollapsedContent = "/* ... */",
            IsImplementation = true
        };

        /// <summary>
        /// Used for SET ... END ranges, the only ranges Parse emits with this definition.
        /// </summary>
        private static readonly OutliningNodeDefinition BeginEndDefinition = new OutliningNodeDefinition("BeginEnd")
        {
            DefaultCollapsedContent = " BEGIN ... END ",
            IsImplementation = true
        };

        private readonly List<OutliningNode> _outliningNodes = new List<OutliningNode>();

        /// <summary>
        /// One entry per batch, each built from the interesting tokens collected up to a GO token
        /// or to the end of the text.
        /// </summary>
        public List<PreParsedTokenStore> Batches = new List<PreParsedTokenStore>();

        private void AddNode(TextRange textRange, IOutliningNodeDefinition definition)
        {
            _outliningNodes.Add(new OutliningNode(textRange, definition));
        }

        public void Parse(ITextSnapshot snapshot)
        {
            var startStack = new List<IToken>();
            var beginStack = new List<IToken>();
            var regionStack = new List<IToken>();

            var tokenStore = new List<TokenStorage>();

            var reader = snapshot.GetReader(0);
            while (!reader.IsAtSnapshotEnd)
            {
                IToken token = reader.ReadToken();
                if (token == null)
                {
                    break;
                }

                // Only interesting tokens, paired with their text, are kept for batches; the
                // switch below still sees every token.
                if (InterestingTokenStream.IsInteresting(token))
                {
                    tokenStore.Add(new TokenStorage(snapshot.GetSafeSubstring(token.TextRange), token));
                }

                switch (token.Id)
                {
                    case (int)TSqlTokenType.GO:
                        // A GO with no interesting tokens collected since the last batch adds no
                        // empty batch. A batch's end offset is that of its last collected token.
                        if (tokenStore.Count > 0)
                        {
                            Batches.Add(new PreParsedTokenStore(new CursorReferencedTokenStore(tokenStore, tokenStore.Last().Range.EndOffset)));
                            tokenStore.Clear();
                        }
                        
                        break;

                    case (int)TSqlTokenType.Set:
                        {
                            // Peeks at the next interesting token so that SET NOCOUNT is not
                            // treated as an outlining start.
                            IToken nextToken = InterestingTokenStream.Peek(reader);
                            if (nextToken == null || nextToken.Id != (int)TSqlTokenType.NoCount)
                            {
                                startStack.Add(token);
                            }
                        }
                        break;
                    case (int)TokenType.RegularBlockCommentStart:
                        regionStack.Add(token);
                        break;
                    case (int)TSqlTokenType.Begin:
                        beginStack.Add(token);
                        break;
                    case (int)TSqlTokenType.End:
                        {
                            // When both stacks are non-empty, END closes whichever opener started
                            // later. Example: with SET at 0, BEGIN at 20, then END, END, the first
                            // END pops the BEGIN without a node, and the second pops the SET and
                            // adds a node from 0 to its own end.
                            IToken beginToken = beginStack.LastOrDefault();
                            IToken startToken = startStack.LastOrDefault();
                            if (beginToken != null && startToken != null)
                            {
                                if (beginToken.TextRange.StartOffset > startToken.TextRange.StartOffset)
                                {
                                    startToken = null;
                                }
                                else
                                {
                                    beginToken = null;
                                }
                            }

                            if (startToken != null)
                            {
                                AddNode(new TextRange(startToken.TextRange.StartOffset, token.TextRange.EndOffset), BeginEndDefinition);
                                startStack.RemoveAt(startStack.Count - 1);
                            }
                            else if (beginToken != null)
                            {
                                // Matching a BEGIN only keeps later END tokens aligned with their
                                // openers; no node is emitted for it.
                                beginStack.RemoveAt(beginStack.Count - 1);
                            }
                        }
                        break;
                    case (int)TokenType.RegularBlockCommentEnd:
                        {
                            // Closes the most recent block comment start as a region node; an end
                            // with no open start is ignored.
                            IToken startToken = regionStack.LastOrDefault();
                            if (startToken != null)
                            {
                                AddNode(new TextRange(startToken.TextRange.StartOffset, token.TextRange.EndOffset), RegionDefinition);
                                regionStack.RemoveAt(regionStack.Count - 1);
                            }
                        }
                        break;

                    case (int)TSqlTokenType.MultilineComment:
                        AddNode(token.TextRange, MultiLineCommentDefinition);
                        break;
                }
            }

            // Tokens after the last GO form the final batch.
            if (tokenStore.Count > 0)
            {
                Batches.Add(new PreParsedTokenStore(new CursorReferencedTokenStore(tokenStore, tokenStore.Last().Range.EndOffset)));
                tokenStore.Clear();
            }
        }

        #region Implementation of IEnumerable

        public IEnumerator<OutliningNode> GetEnumerator()
        {
            return _outliningNodes.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        #endregion
    }
}
