using System.Collections.Generic;
using System;
using GarbeNix.Common.Providers.Ssrs.Models;
namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the information to know what reports to deploy and where to deploy them.
    /// </summary>
    public class DeployReportsMessage {
        /// <summary>
        ///     Initializes a new instance of the <see cref="DeployReportsMessage"/> class.
        /// </summary>
        /// <param name="reportsToDeploy">The reports that need to be deployed.</param>
        /// <param name="sourceServer">The source server where the reports originate from.</param>
        /// <param name="targetServer">The target server where the reports are requested to be deployed to.</param>
        /// <param name="targetPath">The target path where the reports are requested to be deployed to.</param>
        public DeployReportsMessage(IEnumerable<ReportMetadata> reportsToDeploy, Uri sourceServer, Uri targetServer, String targetPath) {
            // Arguments are stored unvalidated and by reference; a lazy ReportsToDeploy sequence
            // is enumerated each time it is read.
            this.ReportsToDeploy = reportsToDeploy;
            this.SourceServer = sourceServer;
            this.TargetServer = targetServer;
            this.TargetPath = targetPath;
        }

        /// <summary>
        ///     Gets the reports to deploy.
        /// </summary>
        public IEnumerable<ReportMetadata> ReportsToDeploy { get; private set; }

        /// <summary>
        ///     Gets the source server.
        /// </summary>
        public Uri SourceServer { get; private set; }

        /// <summary>
        ///     Gets the target server.
        /// </summary>
        public Uri TargetServer { get; private set; }

        /// <summary>
        ///     Gets the target path.
        /// </summary>
        public String TargetPath { get; private set; }
    }
}
