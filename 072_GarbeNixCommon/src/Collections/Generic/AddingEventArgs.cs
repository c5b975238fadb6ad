namespace GarbeNix.Common.Collections.Generic
{
    /// <summary>
    /// Event that passes a value that is about to be added to the collection.
    /// </summary>
    /// <typeparam name="TItem">Type of the item.</typeparam>
    public class AddingEventArgs<TItem> : ItemEventArgs<TItem>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AddingEventArgs{TItem}"/> class.
        /// </summary>
        /// <param name="item">The item.</param>
        public AddingEventArgs(TItem item)
            : base(item)
        {
            // Defaults to true, so the add proceeds unless a handler sets this to false.
            AllowAdd = true;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the object can be added.
        /// </summary>
        public bool AllowAdd { get; set; }
    }
}
