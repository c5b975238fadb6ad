/*
 * Holds what is needed to reload one side of a comparison: connection details, solution ids,
 * snapshot time, provider identity and options, and a deferred loader.
 */
using GarbeNix.Common.Options;
using System;

namespace GarbeNix.CarbonFramework
{
    public class LoadableResultSource
    {
        public LoadableResultSource(
            string connectionString,
            Guid solutionId,
            Guid solutionItemId,
            DateTime snapshotTimeUtc,
            Guid providerUniqueId,
            IOptionGroup providerCreationParameters,
            Func<ICarbonObjectRoot> loader,
            string sourceName)
        {
            // Only the reference and string arguments are checked; Guid.Empty ids and a default
            // DateTime pass through unchanged.
            if (providerCreationParameters == null)
            {
                throw new ArgumentNullException("providerCreationParameters");
            }

            if (loader == null)
            {
                throw new ArgumentNullException("loader");
            }

            // Empty strings are refused like null, and each failure is reported as
            // ArgumentNullException.
            if (String.IsNullOrEmpty(connectionString))
            {
                throw new ArgumentNullException("connectionString");
            }

            if (String.IsNullOrEmpty(sourceName))
            {
                throw new ArgumentNullException("sourceName");
            }

            // The loader is kept, not invoked, so no object root is built until a caller runs it.
            this.Loader = loader;
            this.SourceName = sourceName;
            this.ProviderCreationParameters = providerCreationParameters;
            this.ProviderUniqueId = providerUniqueId;
            this.SnapshotTimeUtc = snapshotTimeUtc;
            this.SolutionItemId = solutionItemId;
            this.SolutionId = solutionId;
            this.ConnectionString = connectionString;
            // StartingPoint is the only property writable after construction; it starts as "/."
            // until a caller replaces it.
            this.StartingPoint = "/.";
        }

        public string ConnectionString { get; private set; }
        public Func<ICarbonObjectRoot> Loader { get; private set; }
        public IOptionGroup ProviderCreationParameters { get; private set; }
        public Guid ProviderUniqueId { get; private set; }
        public DateTime SnapshotTimeUtc { get; private set; }
        public Guid SolutionId { get; private set; }
        public Guid SolutionItemId { get; private set; }
        public string SourceName { get; private set; }
        public string StartingPoint { get; set; }
    }
}
