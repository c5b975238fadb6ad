/*
 * Binds connection assets to the connections group with an editor factory.
 */
namespace App.Validation
{
    using GarbeNix.LegiTest.Core.AssetGatherers;
    using GarbeNix.LegiTest.Core.Assets;
    using GarbeNix.LegiTest.Contracts.Core;

    internal class ConnectionAssetGatherer : TestAssetGatherer<ConnectionAsset>
    {
        public ConnectionAssetGatherer()
            : base(
                ConnectionAsset.UniqueAssetTypeId,
                CoreAssetGroups.Connections,
                suite => new ConnectionAssetEditor(suite))
        {
        }
    }
}
