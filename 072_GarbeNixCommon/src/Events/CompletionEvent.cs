namespace GarbeNix.Common.Events {
    /// <summary>
    ///   Represents an event that has completed.
    /// </summary>
    public abstract class CompletionEvent : ProgressEvent {
        /// <summary>
        ///   Initializes a new instance of the <see cref = "CompletionEvent" /> class.
        /// </summary>
        /// <param name = "totalItems">The amount of items that were processed.</param>
        protected CompletionEvent(int totalItems) : base(totalItems, totalItems) {
        }

        /// <summary>
        ///   Returns a <see cref = "System.String" /> that represents this instance.
        /// </summary>
        /// <returns>
        ///   A <see cref = "System.String" /> that represents this instance.
        /// </returns>
        public override string ToString() {
            // Returns fixed text that is not localized and does not include the item count.
            return "Operation Complete";
        }
    }
}
