using System;

namespace GarbeNix.Common.Events
{
    /// <summary>
    /// Event that passes the percent of a longer unit of work that has been completed.
    /// </summary>
    public class ProgressEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ProgressEventArgs"/> class.
        /// </summary>
        /// <param name="percentComplete">The percent complete.</param>
        public ProgressEventArgs(int percentComplete)
        {
            // Not clamped to 0..100; receivers get the value exactly as passed.
            PercentComplete = percentComplete;
        }

        /// <summary>
        /// Gets the percent complete.
        /// </summary>
        public int PercentComplete { get; private set; }
    }
}
