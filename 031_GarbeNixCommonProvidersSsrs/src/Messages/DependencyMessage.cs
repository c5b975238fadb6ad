using System.Collections.Generic;
using GarbeNix.Common.Providers.Ssrs.Models;
namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the information necessary to coordinate working with dependencies surfaced by moving or copying reports from one location to another.
    /// </summary>
    public class DependencyMessage {
        /// <summary>
        ///     Gets or sets the source web server where dependencies are being surfaced from.
        /// </summary>
        public Webserver SourceWebserver { get; set; }

        /// <summary>
        ///     Gets or sets the reports (one or more) where this dependency request came from.
        /// </summary>
        public IEnumerable<ReportMetadata> Reports { get ; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether this dependency occurred from an overwrite message or not.
        /// </summary>
        public bool Overwrite { get; set; }

        /// <summary>
        ///     Gets or sets the information for a copy request.
        /// </summary>
        public CopyItemMessage CopyMessage { get; set; }
    }
}
