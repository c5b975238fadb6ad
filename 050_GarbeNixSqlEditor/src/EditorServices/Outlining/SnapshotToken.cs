/*
 * Immutable pairing of a lexer token id with the snapshot range that token occupies.
 */
using ActiproSoftware.Text;

namespace GarbeNix.SqlEditor.EditorServices.Outlining
{
    public class SnapshotToken
    {
        public int TokenId { get; private set; }

        public TextSnapshotRange Range { get; private set; }

        public SnapshotToken(int tokenId, TextSnapshotRange range)
        {
            TokenId = tokenId;
            Range = range;
        }
    }
}
