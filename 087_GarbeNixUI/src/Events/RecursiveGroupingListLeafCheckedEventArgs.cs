using System;
using GarbeNix.UI.Lists;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// The leaf of a recursive grouping list whose check state changed.
    /// </summary>
    public class RecursiveGroupingListLeafCheckedEventArgs : EventArgs
    {
        public RecursiveGroupingListLeafCheckedEventArgs(RecursiveGroupingListLeaf leaf)
        {
            this.Leaf = leaf;
        }

        public RecursiveGroupingListLeaf Leaf { get; private set; }
    }
}
