namespace GarbeNix.Common.Sql.Execution
{
    using System;

    /// <summary>
    /// Represents an event that indicates that a batch is starting.
    /// </summary>
    public class BatchStartingEvent : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="BatchStartingEvent" /> class.
        /// </summary>
        /// <param name="currentBatch">The current batch.</param>
        /// <param name="batchCount">The batch count.</param>
        public BatchStartingEvent(int currentBatch, int batchCount)
        {
            // Values are stored as given; nothing checks that CurrentBatch lies within BatchCount.
            CurrentBatch = currentBatch;
            BatchCount = batchCount;
        }

        /// <summary>
        /// Gets the count of batches being executed.
        /// </summary>
        /// <value>The count of batches being executed.</value>
        public int BatchCount { get; private set; }

        /// <summary>
        /// Gets the current batch being executed.
        /// </summary>
        /// <value>The current batch being executed.</value>
        public int CurrentBatch { get; private set; }
    }
}
