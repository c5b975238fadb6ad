using System;

namespace GarbeNix.Common.Collections.Generic
{
    /// <summary>
    /// Specific <see cref="EventArgs"/> implementation that includes an item.
    /// </summary>
    /// <typeparam name="TItem">The type of item.</typeparam>
    public abstract class ItemEventArgs<TItem> : EventArgs
    {
        /// <summary>
        /// Gets the item.
        /// </summary>
        /// <value>The item.</value>
        public TItem Item
        {
            // Set once by the constructor; handlers can read the item but not replace it.
            get; private set;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ItemEventArgs&lt;TItem&gt;"/> class.
        /// </summary>
        /// <param name="item">The item.</param>
        protected ItemEventArgs(TItem item)
        {
            Item = item;
        }
    }
}
