using System;
namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the information necessary to prompt the user when overwriting a report in the destination folder.
    /// </summary>
    public class OverwriteMessage {
        /// <summary>
        ///     Gets or sets the message to show the user.
        /// </summary>
        public String Message { get; set; }

        /// <summary>
        ///     Gets or sets the user state.
        /// </summary>
        public Object UserState { get; set; }
    }
}
