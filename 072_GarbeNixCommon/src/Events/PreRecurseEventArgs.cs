using System;

namespace GarbeNix.Common.Events
{
    /// <summary>
    /// Event that passes the arguments of a step before an item is recursed.
    /// </summary>
    /// <typeparam name="T">The root item type.</typeparam>
    public class PreRecurseEventArgs<T> : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PreRecurseEventArgs{T}"/> class.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <param name="parent">The parent.</param>
        /// <param name="root">The root.</param>
        /// <param name="level">The level.</param>
        /// <param name="tag">The tag.</param>
        public PreRecurseEventArgs(T item, T parent, T root, int level, object tag)
        {
            // Same fields as the post-recurse step; unlike it, this step also offers SkipChildren.
            Item = item;
            Parent = parent;
            Root = root;
            // Level is stored unchecked, so a negative or overflowing depth passes through as
            // given.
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
        /// Gets or sets a value indicating whether the recursion is to be cancelled.
        /// </summary>
        public bool Cancel { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether to skip the children.
        /// </summary>
        public bool SkipChildren { get; set; }
    }
}
