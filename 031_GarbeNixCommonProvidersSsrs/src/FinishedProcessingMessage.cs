using System.Collections.Generic;
using GarbeNix.Common.Providers.Ssrs.Models;namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the signal to those that are listening to this message that the processing of reporting items has completed and to stop showing the busy indicator.
    /// </summary>
    public class FinishedProcessingMessage {
        /// <summary>
        /// This may be null when no warnings were collected, since nothing sets a default.
        /// </summary>
        public IEnumerable<ReportItemWarning> Warnings { get; set; }
    }
}
