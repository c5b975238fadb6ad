namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    /// <summary>
    /// An input key to be used in finding differences
    /// </summary>
    public class InputKey
    {
        /// <summary>
        /// Gets or sets the comparer.
        /// </summary>
        /// <value>
        /// The comparer.
        /// </value>
        public ColumnComparer Comparer { get; set; }

        /// <summary>
        /// Gets or sets the index of the column to be used for comparison purposes.
        /// </summary>
        /// <value>
        /// The index of the column.
        /// </value>
        public int ColumnIndex { get; set; }

        /// <summary>
        /// Gets or sets the index of the child column.
        /// </summary>
        /// <value>
        /// The index of the child column.
        /// </value>
        public int ChildColumnIndex { get; set; }

        /// <summary>
        /// Gets or sets the index of the queue key.
        /// </summary>
        /// <value>
        /// The index of the queue key.
        /// </value>
        public int QueueKeyIndex { get; set; }
    }
}
