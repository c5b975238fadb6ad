using System;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Ssis
{
    /// <summary>
    /// Loads and stores a list of package references.
    /// </summary>
    public abstract class PackageReferenceAssetGatherer : TestAssetGatherer<PackageReferenceAsset>
    {
        /// <summary>
        /// Default constructor that should be called by inheritors.
        /// </summary>
        /// <param name="compatibleAssetTypeUniqueId">Unique id of the version-specific package reference asset type.</param>
        /// <param name="sourceProvider">Source provider used by the package location editor.</param>
        protected PackageReferenceAssetGatherer(Guid compatibleAssetTypeUniqueId, ISsisSourceProvider sourceProvider)
            // Each editor made by this factory captures the same source provider given to the
            // constructor, so every package location editor browses through that one provider.
            : base(compatibleAssetTypeUniqueId, PackageReferenceAsset.AssetGroupTypeId, tests => new PackageLocationEditor(tests, sourceProvider))
        {
        }
    }
}
