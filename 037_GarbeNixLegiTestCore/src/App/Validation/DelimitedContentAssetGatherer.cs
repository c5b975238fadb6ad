using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.AssetGatherers;

namespace App.Validation
{
    /// <summary>
    /// The start object for providing an intermediary between LegiTest, the editor (Visual Studio or the workbench) and the test and test asset editors.
    /// </summary>
    internal class DelimitedContentAssetGatherer : TestAssetGatherer<DelimitedContentAsset>
    {
        /// <summary>
        /// Instantiates a new instance of the <see cref="DelimitedContentAssetGatherer"/> class.
        /// </summary>
        public DelimitedContentAssetGatherer()
            : base(DelimitedContentAsset.UniqueAssetTypeId, 
                   CoreAssetGroups.FlatFiles,
                   owningSuite=>new DelimitedContentAssetEditor(owningSuite))
        {
        }
    }
}
