using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.AssetGatherers;

namespace App.Validation
{
    /// <summary>
    /// The start object for providing an intermediary between LegiTest, the editor (Visual Studio or the workbench) and the test and test asset editors.
    /// </summary>
    internal class DirectoryReferenceAssetGatherer : TestAssetGatherer<DirectoryReferenceAsset>
    {
        /// <summary>
        /// Instantiates a new instance of the <see cref="DirectoryReferenceAssetGatherer"/> class.
        /// </summary>
        public DirectoryReferenceAssetGatherer()
            : base(DirectoryReferenceAsset.UniqueAssetTypeId, 
                   CoreAssetGroups.Directories,
                   owningSuite => new DirectoryReferenceAssetEditor(owningSuite))
        {
        }
    }
}
