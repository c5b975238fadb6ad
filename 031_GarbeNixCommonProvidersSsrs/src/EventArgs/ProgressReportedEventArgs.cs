using System;
namespace GarbeNix.Common.Providers.Ssrs.EventArgs {
    /// <summary>
    ///     Encapsulates the ability to allow the parent logic determine progress.
    /// </summary>
    public class ProgressReportedEventArgs : System.EventArgs {
        /// <summary>
        ///     Gets or sets the percentage complete.
        /// </summary>
        /// <value>The percentage complete.</value>
        public Double PercentComplete { get; set; }

        /// <summary>
        ///     Gets or sets the estimated time until completion.
        /// </summary>
        /// <value>The estimated time until completion.</value>
        public TimeSpan EstimatedTimeUntilCompletion { get; set; }
    }
}
