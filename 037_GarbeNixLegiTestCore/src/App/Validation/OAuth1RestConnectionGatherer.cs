/*
 * Registers OAuth1 REST connection assets with the gatherer base: their type id, the connections
 * group, and a factory creating an editor for a given suite.
 */
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Assets;

namespace App.Validation
{
	internal class OAuth1RestConnectionGatherer : TestAssetGatherer<OAuth1RestConnectionAsset>
	{
		public OAuth1RestConnectionGatherer()
			: base(OAuth1RestConnectionAsset.UniqueAssetTypeId, CoreAssetGroups.Connections,
				suite => new OAuth1RestConnectionAssetEditor(suite))
		{
		}
	}
}
