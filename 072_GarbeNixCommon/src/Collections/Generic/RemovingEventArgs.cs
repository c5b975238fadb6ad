namespace GarbeNix.Common.Collections.Generic
{
    /// <summary>
    /// EventArgs given when Removing an item.
    /// </summary>
    /// <typeparam name="TItem">The Type of the item being removed.</typeparam>
    public class RemovingEventArgs<TItem> : ItemEventArgs<TItem>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RemovingEventArgs{TItem}"/> class.
        /// </summary>
        /// <param name="item">The item being removed.</param>
        public RemovingEventArgs(TItem item)
            : base(item)
        {
            // Removal goes ahead unless a handler sets this to false.
            AllowRemove = true;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the event that is being sent should be allowed.
        /// </summary>
        /// <value>
        /// <c>true</c> if allow remove; otherwise, <c>false</c>.
        /// </value>
        public bool AllowRemove
        {
            get;
            set;
        }
    }
}
