/*
 * Configures a gatherer for delimited file reference assets entirely through the base
 * constructor's arguments.
 */
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Contracts.Core;

namespace App.Validation
{
    class DelimitedFileReferenceGatherer : TestAssetGatherer<DelimitedFileReferenceAsset>
    {
        public DelimitedFileReferenceGatherer() : base(
            DelimitedFileReferenceAsset.UniqueAssetTypeId, 
            CoreAssetGroups.FlatFiles, 
            i => new DelimitedFileReferenceAssetEditor(i)) { }
    }
}
