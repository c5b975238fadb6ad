/*
 * Sorted list of SnapshotToken whose factory rebuilds each item with its original id and a new
 * range.
 */
using System;
using ActiproSoftware.Text;

namespace GarbeNix.SqlEditor.EditorServices.Outlining
{
    internal class SortedSnapshotTokenList : SortedTextRangeItemList<SnapshotToken>
    {
        public SortedSnapshotTokenList()
            : base(item => item.Range, (item, result) => new SnapshotToken(item.TokenId, result))
        {
        }
    }
}
