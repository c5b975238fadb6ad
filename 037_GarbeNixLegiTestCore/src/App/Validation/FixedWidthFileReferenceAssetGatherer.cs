/*
 * Registers the fixed-width file reference asset type in the flat-files asset group, with a
 * factory that builds a new editor for each owning suite.
 */
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Assets;

namespace App.Validation
{
	internal class FixedWidthFileReferenceAssetGatherer : TestAssetGatherer<FixedWidthFileReferenceAsset>
	{
		public FixedWidthFileReferenceAssetGatherer() : base(FixedWidthFileReferenceAsset.UniqueAssetTypeId, CoreAssetGroups.FlatFiles, owningSuite => new FixedWidthFileReferenceAssetEditor(owningSuite))
		{
		}
	}
}
