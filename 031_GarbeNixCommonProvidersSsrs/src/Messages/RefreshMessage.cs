namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the information necessary to determine which kind of refresh request should occur.
    /// </summary>
    public class RefreshMessage {
        /// <summary>
        ///     Gets or sets the value indicating whether a database refresh should occur.
        /// </summary>
        public bool IsDatabaseRefreshRequested { get; set; }

        /// <summary>
        ///     Gets or sets the value indicating whether a web refresh should occur.
        /// </summary>
        public bool IsWebRefreshRequested { get; set; }

        /// <summary>
        ///     Gets or sets the value indicating whether a complete refresh of all information in the left hand side should occur.
        /// </summary>
        public bool IsLeftRefreshRequested { get; set; }

        /// <summary>
        ///     Gets or sets the value indicating whether a complete refresh of the information should occur on the right side.
        /// </summary>
        public bool IsRightRefreshRequested { get; set; }

        /// <summary>
        ///     Gets or sets the value indicating whether a complete reset should occur.
        /// </summary>
        public bool IsResetRequested { get; set; }
    }
}
