using System;
namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the information necessary to display to the user on an error.
    /// </summary>
    public class ErrorEncounteredMessage {
        /// <summary>
        ///     Gets or sets the error code.
        /// </summary>
        public String Code { get; set; }

        /// <summary>
        ///     Gets or sets the exception associated with the error.
        /// </summary>
        public Exception Exception { get; set; }

        /// <summary>
        ///     Gets or sets the message that expresses the details surrounding the exception.
        /// </summary>
        public String Message { get; set; }

        /// <summary>
        ///     Gets or sets the severity.
        /// </summary>
        public String Severity { get; set; }

        /// <summary>
        ///     Gets or sets the stack trace.
        /// </summary>
        public String StackTrace { get; set; }

        /// <summary>
        ///     Gets or sets the error title.
        /// </summary>
        public String Title { get; set; }
    }
}
