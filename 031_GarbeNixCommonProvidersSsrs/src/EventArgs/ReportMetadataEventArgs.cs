using System;
using System.Collections.Generic;
using GarbeNix.Common.Providers.Ssrs.Models;
namespace GarbeNix.Common.Providers.Ssrs.EventArgs {
    /// <summary>
    ///     Encapsulates the metadata that is returned by the event.
    /// </summary>
    public class ReportMetadataEventArgs : System.EventArgs {
        /// <summary>
        ///     Gets or sets the item.
        /// </summary>
        public ReportMetadata ReportItem { get; set; }

        /// <summary>
        ///     Gets or sets the items.
        /// </summary>
        public IEnumerable<ReportMetadata> ReportItems { get; set; }
    }
}
