using System;
using System.Collections.Generic;
using GarbeNix.Common.Providers.Ssrs.Models;
namespace GarbeNix.Common.Providers.Ssrs.EventArgs {
    /// <summary>
    ///     Encapsulates the dependency identification process is complete.
    /// </summary>
    public class ReportDependencyCompleteArgs : System.EventArgs {
        /// <summary>
        ///     Gets or sets the reports that were the item or items that were evaluated for dependences.
        /// </summary>
        public IEnumerable<ReportMetadata> Reports { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether the item or items were found to have any dependencies.
        /// </summary>
        public Boolean HasDependencies { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether an error is present or not as part of this results.
        /// </summary>
        public Boolean IsErrorPresent { get; set; }

        /// <summary>
        ///     Gets or sets the error message to show to the end user if an error is present as part of this results.
        /// </summary>
        public String ErrorMessage { get; set; }
    }
}
