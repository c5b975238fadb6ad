/*
 * Binds validation manifest assets to the validation manifests group with an editor factory.
 */
namespace App.Validation
{
    using GarbeNix.LegiTest.Core.AssetGatherers;
    using GarbeNix.LegiTest.Core.Assets;
    using GarbeNix.LegiTest.Contracts.Core;

    internal class ValidationManifestAssetGatherer : TestAssetGatherer<ValidationManifestAsset>
    {
        public ValidationManifestAssetGatherer()
            : base(
                ValidationManifestAsset.UniqueAssetTypeId,
                CoreAssetGroups.ValidationManifests,
                suite => new ValidationManifestAssetEditor(suite))
        {
        }
    }
}
