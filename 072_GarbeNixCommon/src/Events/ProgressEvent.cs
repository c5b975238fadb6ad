using System;

namespace GarbeNix.Common.Events
{
    /// <summary>
    /// Event that passes the progress of an action that has occurred.
    /// </summary>
    public abstract class ProgressEvent : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ProgressEvent"/> class.
        /// </summary>
        /// <param name="itemsComplete">The items complete.</param>
        /// <param name="totalItems">The total items.</param>
        protected ProgressEvent(int itemsComplete, int totalItems)
            : this(itemsComplete, totalItems, string.Empty)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ProgressEvent"/> class.
        /// </summary>
        /// <param name="itemsComplete">The items complete.</param>
        /// <param name="totalItems">The total items.</param>
        /// <param name="itemName">Name of the item.</param>
        protected ProgressEvent(int itemsComplete, int totalItems, string itemName)
        {
            // The two-argument overload passes an empty name, so only an explicit null is
            // rejected.
            if (itemName == null) { throw new ArgumentNullException("itemName"); }

            // Neither count is validated: complete may exceed total, and either may be negative.
            ItemsComplete = itemsComplete;
            TotalItems = totalItems;
            ItemName = itemName;
        }

        /// <summary>
        /// Gets the name of the item.
        /// </summary>
        public string ItemName { get; private set; }

        /// <summary>
        /// Gets the items complete.
        /// </summary>
        public int ItemsComplete { get; private set; }

        /// <summary>
        /// Gets the total items.
        /// </summary>
        public int TotalItems { get; private set; }

        /// <summary>
        /// Gets the percent complete (calculated).
        /// </summary>
        public int PercentComplete { get { return TotalItems == 0 ? 100 : (ItemsComplete * 100) / TotalItems; } }

        /// <summary>
        /// Returns a string that represents the current object.
        /// </summary>
        /// <returns>
        /// A string that represents the current object.
        /// </returns>
        public override string ToString()
        {
            // Shows ItemsComplete plus one, the item now in progress; for 4 of 10 named Copy it
            // prints "Copy (5 / 10)".
            return ItemName + " (" + (ItemsComplete + 1) + " / " + TotalItems + ")";
        }
    }
}
