using System;
using System.Collections.Generic;
using GarbeNix.Common.Providers.Ssrs.Models;
namespace GarbeNix.Common.Providers.Ssrs.EventArgs {
    /// <summary>
    ///     Encapsulates the data that should be transferred when copying reports is complete.
    /// </summary>
    public class CopyReportingCompleteArgs : System.EventArgs {
        /// <summary>
        ///     Gets or sets a value indicating whether this operation was flagged for overwrite.  That is, did the end user request to
        ///     overwrite the location when copying the reports contained?
        /// </summary>
        public Boolean IsOverwriteRequested { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether an error is present or not as part of this results.
        /// </summary>
        public Boolean IsErrorPresent { get; set; }

        /// <summary>
        ///     Gets or sets the error message to show to the end user if an error is present as part of this results.
        /// </summary>
        public String ErrorMessage { get; set; }

        /// <summary>
        ///     Gets or sets the exception message that was generated as part of this results.
        /// </summary>
        public String ExceptionMessage { get; set; }

        /// <summary>
        ///     Gets or sets the warnings that were generated while operating upon this report item.
        /// </summary>
        public IEnumerable<ReportItemWarning> Warnings { get; set; }

        /// <summary>
        ///     Gets or sets the user state that was placed in when the event was generated.  This might also be the details surrounding a
        ///     caller object such as the TreeViewItem that initiated the operation.
        /// </summary>
        public Object UserState { get; set; }
    }
}
