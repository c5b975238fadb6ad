/*
 * Registers the comparison manifest asset type with the test asset gathering base class by passing
 * its type id, its asset group, and a factory that builds a ComparisonManifestAssetEditor from the
 * value the base class supplies.
 */
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.HostIntegration;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace App.Validation
{
    internal class ComparisonManifestAssetGatherer: TestAssetGatherer<ComparisonManifestAsset>
    {
        public ComparisonManifestAssetGatherer()
            : base(
                ComparisonManifestAsset.UniqueAssetTypeId, 
                CoreAssetGroups.ComparisonManifests, 
                c => new ComparisonManifestAssetEditor(c))
        {
        }
    }
}
