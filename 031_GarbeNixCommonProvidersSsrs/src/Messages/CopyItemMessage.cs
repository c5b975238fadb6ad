using System;
using GarbeNix.Common.Providers.Ssrs.Models;
namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the information necessary to coordinate the copying of one or more reports.
    /// </summary>
    public class CopyItemMessage {
        /// <summary>
        ///     Gets or sets the value indicating whether or not to prompt for dependencies if found.
        /// </summary>
        public Boolean PromptIfDependencies {  get; set; }

        /// <summary>
        ///     Gets or sets the value indicating whether or not to copy any dependencies via the items requested to be copied.
        /// </summary>
        public Boolean MoveDependencies {
            // The copy logic that reads this flag uses it together with PromptIfDependencies to
            // decide whether dependencies are copied.
            get;
            set;
        }

        /// <summary>
        ///     Gets or sets the value representing whether or not this operation is considered an overwrite.
        /// </summary>
        public Boolean IsOverwrite {
            // This is distinct from PromptOverwrite: this flag records that overwrite was chosen,
            // and PromptOverwrite asks whether to ask.
            get;
            set;
        }

        /// <summary>
        ///     Gets or sets the value indicating whether or not to prompt for overwriting if the location already has the report defined.
        /// </summary>
        public Boolean PromptOverwrite {
            get;
            set;
        }

        /// <summary>
        ///     Gets or sets the report to copy this iteration.
        /// </summary>
        public ReportMetadata ReportToCopy {
            // This holds one report per message, so copying several reports takes one message per
            // report.
            get;
            set;
        }
    }
}
