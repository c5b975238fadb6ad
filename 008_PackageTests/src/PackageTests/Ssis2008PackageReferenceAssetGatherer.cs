/*
 * Binds the base package reference asset gatherer to the SSIS 2008 asset id and to an SSIS source
 * provider built on a package helper.
 */
namespace PackageTests
{
    #region

    using GarbeNix.Common.Providers.Ssis.Helpers;
    using GarbeNix.LegiTest.Ssis;
    using SSIS2008Provider;

    #endregion

    internal class Ssis2008PackageReferenceAssetGatherer : PackageReferenceAssetGatherer
    {
        public Ssis2008PackageReferenceAssetGatherer()
            : base(PackageReferenceAsset.Ssis2008PackageReferenceAssetUniqueId, new SsisSourceProvider(new PackageHelper()))
        {
        }
    }
}
