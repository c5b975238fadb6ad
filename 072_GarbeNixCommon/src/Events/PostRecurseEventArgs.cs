using System;

namespace GarbeNix.Common.Events
{
    /// <summary>
    /// Event that passes the arguments of a step after an item has been recursed.
    /// </summary>
    /// <typeparam name="T">The root item type.</typeparam>
    public class PostRecurseEventArgs<T> : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PostRecurseEventArgs{T}"/> class.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <param name="parent">The parent.</param>
        /// <param name="root">The root.</param>
        /// <param name="level">The level.</param>
        /// <param name="tag">The tag.</param>
        public PostRecurseEventArgs(T item, T parent, T root, int level, object tag)
        {
            // All values are stored as passed; parent may be null or default for the root item,
            // which this class does not check.
            Item = item;
            Parent = parent;
            Root = root;
            // Level is not range-checked; any integer the walker supplies is kept.
            Level = level;
            Tag = tag;
        }

        /// <summary>
        /// Gets the tag.
        /// </summary>
        public object Tag { get; private set; }

        /// <summary>
        /// Gets the item.
        /// </summary>
        public T Item { get; private set; }

        /// <summary>
        /// Gets the parent.
        /// </summary>
        public T Parent { get; private set; }

        /// <summary>
        /// Gets the root.
        /// </summary>
        public T Root { get; private set; }

        /// <summary>
        /// Gets the level.
        /// </summary>
        public int Level { get; private set; }

        /// <summary>
        /// Gets or sets a value indicating whether the recursion is to be canceled.
        /// </summary>
        public bool Cancel { get; set; }
    }
}
