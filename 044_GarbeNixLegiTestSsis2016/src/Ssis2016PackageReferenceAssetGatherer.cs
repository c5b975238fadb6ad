/*
 * Gathers SSIS 2016 package-reference assets by giving the base gatherer the SSIS 2016 asset id
 * and its own SSIS 2017 source provider.
 */
using GarbeNix.Common.Providers.Ssis.Helpers;
using GarbeNix.LegiTest.Ssis;

namespace GarbeNix.LegiTest.Ssis2016
{
    internal class Ssis2016PackageReferenceAssetGatherer : PackageReferenceAssetGatherer
    {
        public Ssis2016PackageReferenceAssetGatherer()
            : base(PackageReferenceAsset.Ssis2016PackageReferenceAssetUniqueId, new GarbeNix.Common.Providers.Ssis2017.SsisSourceProvider(new PackageHelper()))
        {
        }
    }
}
