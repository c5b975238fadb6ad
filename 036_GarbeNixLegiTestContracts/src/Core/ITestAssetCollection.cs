/*
 * Declares a collection of assets that knows its owning container and an asset path, derives a
 * file name for each asset, and reads or writes an asset's content on request. It raises
 * CollectionChanged and can migrate to a new asset path using a Guid mapping.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Controls;
using GarbeNix.Common.Serialization;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestAssetCollection : ICollection<ITestAsset>, IXElementSerializable
	{
		/// <summary>
		/// The params overload adds several assets in one call, next to the single-item Add from
		/// ICollection.
		/// </summary>
		void Add(params ITestAsset[] assets);
		ITestAsset Get(Guid uniqueId);

		ITestAssetContainer OwningContainer { get; }

		string AssetPath { get; set; }
		string GetAssetFileName(ITestAsset asset);
		string GetAssetFileName(ITestAsset asset, string assetPath);

		bool CanLoadAssets { get; }
		void ReadContentFor(ITestAsset asset);
		void WriteContentFor(ITestAsset asset);

		void MigrateTo(string newAssetPath, Dictionary<Guid, Guid> uniqueIdMappings);

		event EventHandler<EventArgs> CollectionChanged;

		[SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification="Potential high cost operation.")]
		IEnumerable<ITestElement> GetEligibleElements();
	}
}
