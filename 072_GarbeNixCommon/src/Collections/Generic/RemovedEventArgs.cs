using System;

namespace GarbeNix.Common.Collections.Generic
{
    /// <summary>
    /// EventArgs given when an item has just been removed.
    /// </summary>
    /// <typeparam name="TItem">The type of the item being removed.</typeparam>
    public class RemovedEventArgs<TItem> : ItemEventArgs<TItem>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RemovedEventArgs{TItem}"/> class.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <param name="oldIndex">The old index.</param>
        public RemovedEventArgs(TItem item, int oldIndex)
            : base(item)
        {
            // The position the item had before removal; it no longer refers to the item.
            OldIndex = oldIndex;
        }

        /// <summary>
        /// Gets the index that item which was removed had.
        /// </summary>
        public int OldIndex
        {
            get;
            private set;
        }
    }
}
