/*
 * Holds a list of tokens together with the caret offset they were gathered around; both are set
 * only in the constructor.
 */
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.SqlEditor.Tokenization
{
    public class CursorReferencedTokenStore
    {
        public IList<TokenStorage> Tokens { get; private set; }

        public int CursorOffset { get; private set; }

        public CursorReferencedTokenStore(IEnumerable<TokenStorage> tokens, int cursorOffset)
        {
            CursorOffset = cursorOffset;
            // A null sequence gives an empty list; otherwise the tokens are copied into a new
            // list.
            Tokens = new List<TokenStorage>(tokens ?? Enumerable.Empty<TokenStorage>());
        }
    }
}
