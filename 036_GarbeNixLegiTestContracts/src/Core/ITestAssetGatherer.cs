/*
 * Declares a component tied to one asset type and asset group that builds an editor for an asset.
 */
using System;
using System.Windows.Controls;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestAssetGatherer
	{
		Guid CompatibleAssetTypeUniqueId { get; }
		Guid AssetGroupId { get; }

		AssetEditor CreateUserEditorControl(ITestSuite owningSuite, ITestAsset existingAsset);
	}
}
