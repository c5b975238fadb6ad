/*
 * Registers OAuth2 REST connection assets with the gatherer base: their type id, the connections
 * group, and a factory creating an editor for a given suite.
 */
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Assets;

namespace App.Validation
{
	internal class OAuth2RestConnectionGatherer : TestAssetGatherer<OAuth2RestConnectionAsset>
	{
		public OAuth2RestConnectionGatherer()
			: base(OAuth2RestConnectionAsset.UniqueAssetTypeId, CoreAssetGroups.Connections,
				suite => new OAuth2RestConnectionAssetEditor(suite))
		{
		}
	}
}
