using System;
using GarbeNix.Common.Messages;

namespace GarbeNix.Common.Events
{
    /// <summary>
    /// Event that passes <see cref="IStatusMessage"/> objects.
    /// </summary>
    public class StatusMessageEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="StatusMessageEventArgs"/> class.
        /// </summary>
        /// <param name="text">The message text.</param>
        public StatusMessageEventArgs(string text)
        {
            // Wraps plain text as an Info message with false for the third argument; text itself
            // is not null-checked here.
            Status = new StatusMessage(StatusMessageType.Info, text, false);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StatusMessageEventArgs"/> class.
        /// </summary>
        /// <param name="status">The <see cref="IStatusMessage"/>.</param>
        public StatusMessageEventArgs(IStatusMessage status)
        {
            // Null is rejected so Status is never null when built through this overload.
            if (status == null) { throw new ArgumentNullException("status"); }

            Status = status;
        }

        /// <summary>
        /// Gets the status.
        /// </summary>
        public IStatusMessage Status { get; private set; }
    }
}
