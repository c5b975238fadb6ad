/*
 * Picks the grid data connection a query asset should use. A choice recorded by
 * SetConnectionSelection takes precedence; otherwise the first connection in the asset's container
 * chain that is also picked by a test element which picks the asset is chosen.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Wizards.InteractiveComparison;

namespace App.Validation
{
	internal static class ConnectionSelectionRegistry
	{
		/// <summary>
		/// Maps a query asset id to its chosen connection id for the whole process; later calls
		/// overwrite earlier ones.
		/// </summary>
		private static readonly Dictionary<Guid, Guid> ConnectionSelections = new Dictionary<Guid, Guid>();

		public static void SetConnectionSelection(Guid queryAssetUniqueId, Guid connectionAssetUniqueId)
		{
			ConnectionSelections[queryAssetUniqueId] = connectionAssetUniqueId;
		}

		public static ConnectionSelector GetConnectionSelection(ITestAssetContainer testSuite, ITestAsset asset)
		{
			if (testSuite == null)
				throw new ArgumentNullException("testSuite");
			if (asset == null)
				throw new ArgumentNullException("asset");

			var connections = new List<ConnectionWrapper>();
			var container = asset.OwningCollection.OwningContainer;
			// Nearer containers are added first, so their connections come earlier in the list and
			// win ties; the walk stops at a null or non-container parent.
			while (container != null)
			{
				container.Assets.OfType<IGridDataProvider>().Each(x => connections.Add(new ConnectionWrapper(x)));
				container = container.Parent as ITestAssetContainer;
			}

			var referencingElements = new HashSet<ITestElement>(testSuite.GetAllElements().Where(element =>
				element.CreationParameters.OfType<TestAssetPickerOption>()
					.Any(assetOption => assetOption.Value == asset.UniqueId)));

			// Includes the asset's own id.
			var referencedAssetIds = new HashSet<Guid>(referencingElements.SelectMany(element =>
				element.CreationParameters.OfType<TestAssetPickerOption>()
					.Select(option => option.Value)));

			return SelectConnection(connections, referencedAssetIds, asset.UniqueId);
		}

		private static ConnectionSelector SelectConnection(IList<ConnectionWrapper> connections,
			ICollection<Guid> referencedAssetIds, Guid assetUniqueId)
		{
			var selectedIndex = -1;
			Guid selectedConnectionId;
			// With a recorded selection only that id can match, so an unlisted id yields -1 with
			// no fallback to references. Example: list [A,B], no selection, and an element picks
			// this asset and B: index 1.
			var hasSelection = ConnectionSelections.TryGetValue(assetUniqueId, out selectedConnectionId);

			for (var i = 0; i < connections.Count; i++)
			{
				var connection = connections[i];
				if (hasSelection)
				{
					if (connection.ConnectionAssetId == selectedConnectionId)
					{
						selectedIndex = i;
						break;
					}
				}
				else if (referencedAssetIds.Contains(connection.ConnectionAssetId))
				{
					selectedIndex = i;
					break;
				}
			}

			return new ConnectionSelector(connections, selectedIndex);
		}
	}
}
