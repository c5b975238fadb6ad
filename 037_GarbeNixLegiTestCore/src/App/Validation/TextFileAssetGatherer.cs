/*
 * Binds text file assets to their group with an editor factory.
 */
namespace App.Validation
{
    using GarbeNix.LegiTest.Core.AssetGatherers;
    using GarbeNix.LegiTest.Core.Assets;
    using GarbeNix.LegiTest.Contracts.Core;

    internal class TextFileAssetGatherer : TestAssetGatherer<TextFileAsset>
    {
        public TextFileAssetGatherer()
            : base(
                TextFileAsset.UniqueAssetTypeId,
                CoreAssetGroups.TextFiles,
                suite => new TextFileAssetEditor(suite))
        {
        }
    }
}
