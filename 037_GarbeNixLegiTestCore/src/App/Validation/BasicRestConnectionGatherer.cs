/*
 * Registers basic REST connection assets with the gatherer base in the connections group, with a
 * factory that builds their editor per suite.
 */
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Assets;

namespace App.Validation
{
	internal class BasicRestConnectionGatherer : TestAssetGatherer<BasicRestConnectionAsset>
	{
		public BasicRestConnectionGatherer()
			: base(BasicRestConnectionAsset.UniqueAssetTypeId, CoreAssetGroups.Connections,
				suite => new BasicRestConnectionAssetEditor(suite))
		{
		}
	}
}
