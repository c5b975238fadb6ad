/*
 * Registers grid collection assets under the grid collections group, with a factory that builds a
 * GridCollectionAssetEditor for the owning suite.
 */
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Assets;

namespace App.Validation
{
	internal class GridCollectionAssetGatherer : TestAssetGatherer<GridCollectionAsset>
	{
		public GridCollectionAssetGatherer() :
			base(GridCollectionAsset.UniqueAssetTypeId, CoreAssetGroups.GridCollections,
				owningSuite => new GridCollectionAssetEditor(owningSuite))
		{
		}
	}
}
