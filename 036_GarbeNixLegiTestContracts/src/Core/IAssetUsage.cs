using System;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Represents a usage instance of an asset by some test element.
	/// </summary>
	public interface IAssetUsage
	{
		/// <summary>
		/// The unique id of the element in which this asset is being used.
		/// </summary>
		Guid ElementUniqueId { get; }

		/// <summary>
		/// The unique id of the test in which this asset is being used.
		/// </summary>
		Guid TestUniqueId { get; }

		/// <summary>
		/// The unique id of the test group in which this asset is being used.
		/// </summary>
		Guid TestGroupUniqueId { get; }

		/// <summary>
		/// The unique id of the asset being used.
		/// </summary>
		Guid AssetUniqueId { get; }
	}
}
