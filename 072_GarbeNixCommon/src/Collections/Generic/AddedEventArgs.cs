namespace GarbeNix.Common.Collections.Generic
{
    /// <summary>
    /// Event that passes an item that has been added to a collection.
    /// </summary>
    /// <typeparam name="TItem">Type of the item.</typeparam>
    public class AddedEventArgs<TItem> : ItemEventArgs<TItem>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AddedEventArgs{TItem}"/> class.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <param name="index">The index.</param>
        public AddedEventArgs(TItem item, int index)
            : base(item)
        {
            // Index is stored unchecked; its meaning depends on the raising collection.
            Index = index;
        }

        /// <summary>
        /// Gets the index.
        /// </summary>
        public int Index { get; private set; }
    }
}
