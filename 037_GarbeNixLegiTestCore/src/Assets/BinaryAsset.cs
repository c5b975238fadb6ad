using System.IO;
using System.Resources;

using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Core.Categories;

namespace GarbeNix.LegiTest.Core.Assets
{
	/// <summary>
	/// Binary blob asset.
	/// </summary>
	public abstract class BinaryAsset : TestAsset
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="BinaryAsset"/> class.
		/// </summary>
		/// <param name="name">Name of the connection to create.</param>
		/// <param name="uniqueTypeId">Unique asset type Id of the asset.</param>
		/// <param name="assetGroupId">Unique asset type Id of the asset that this asset is a child of.</param>
		protected BinaryAsset(string name, System.Guid uniqueTypeId, System.Guid assetGroupId)
			: base(name, uniqueTypeId, assetGroupId)
		{
			TestCategory = MiscellaneousTestCategory.Instance;
			IconGeometry = "M1,8 L15,8 M8,1 L1,8 8,15";
		}

		/// <summary>
		/// The type of data storage used to save the information, mostly in regards to saving the value inside resource files.
		/// </summary>
		public override System.Type StorageType
		{
			get
			{
				return typeof(byte[]);
			}
		}

		/// <summary>
		/// Reads the asset into the appropriate value and asset type.
		/// </summary>
		/// <param name="stream">Stream containing the asset to read.</param>
		protected override void ReadAssetContent(System.IO.Stream stream)
		{
			using (System.IO.BinaryReader reader = new System.IO.BinaryReader(stream))
			{
				// The stream holds a 32-bit length prefix followed by that many bytes, the layout
				// written by WriteAssetContent. Disposing the reader also closes the supplied
				// stream.
				var length = reader.ReadInt32();
				ReadValue(reader.ReadBytes(length));
			}
		}

		/// <summary>
		/// Writes the asset content to the file stream supplied.
		/// </summary>
		/// <param name="stream">Stream containing the asset content.</param>
		protected override void WriteAssetContent(Stream stream)
		{
			using (System.IO.BinaryWriter writer = new System.IO.BinaryWriter(stream))
			{
				byte[] array = WriteValue();
				// When WriteValue returns null nothing is written, not even the length, so reading
				// that stream back fails on ReadInt32.
				if (array != null)
				{
					writer.Write(array.Length);
					writer.Write(array);
				}
			}
		}

		/// <summary>
		/// Writes the internal <see cref="TestAsset.StorageType"/> value to the resource writer supplied.
		/// </summary>
		/// <param name="writer">IResourceWriter where this asset will be written.  This should not be null.</param>
		public sealed override void WriteResource(IResourceWriter writer)
		{
			if (writer == null)
			{
				throw new System.ArgumentNullException("writer");
			}

			var array = WriteValue();

			// A null value adds no resource entry, so nothing is stored under ResourceName.
			if (array != null)
			{
				writer.AddResource(ResourceName, array);
			}
		}

		/// <summary>
		/// Serializes the value of the asset.
		/// </summary>
		/// <returns>Byte array containing the serialized value.</returns>
		protected abstract byte[] WriteValue();

		/// <summary>
		/// Deserializes the value of the asset, suitable for using for runtime operations.
		/// </summary>
		/// <param name="array">Array to deserialize.</param>
		protected abstract void ReadValue(byte[] array);
	}
}
