using System;
namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the information necessary to update the selected database path.
    /// </summary>
    public class DatabaseConnectionExplorerMessage {
        /// <summary>
        ///     Gets or sets the selected database path.
        /// </summary>
        public String SelectedDatabasePath { get; set; }
    }
}
