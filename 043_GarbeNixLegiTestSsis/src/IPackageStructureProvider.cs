using System;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Ssis
{
    /// <summary>
    /// Provides the structure of the SSIS package.
    /// </summary>
    public interface IPackageStructureProvider
    {
        /// <summary>
        /// The structure of SSIS items within the package.
        /// </summary>
        SsisItem Structure { get; }

        /// <summary>
        /// The last time the metadata was refreshed.
        /// </summary>
        DateTime? LastRefreshed { get; }
		
        /// <summary>
        /// Refreshes the metadata.
        /// </summary>
        void RefreshMetadata();
    }
}
