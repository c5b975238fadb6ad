using System;

namespace GarbeNix.LegiTest.Core.Assets
{
	/// <summary>
	/// Defines the ids of all core assets
	/// </summary>
	public static class CoreAssetGroups
	{
		/// <summary>
		/// Text Files
		/// </summary>
		public static Guid TextFiles
		{
			// Each getter parses a fixed literal, so every read returns an equal Guid. These
			// values identify asset groups and must stay unchanged, or assets saved under a group
			// id will no longer match their group.
			get { return new Guid("C83096B3-F6A2-4787-BA0B-0E75CDE535A4"); }
		}

		/// <summary>
		/// Flat Files
		/// </summary>
		public static Guid FlatFiles
		{
			get { return new Guid("7A048987-3A13-4E0E-846F-8C973CF02EBF"); }
		}

		/// <summary>
		/// Queries
		/// </summary>
		public static Guid Queries
		{
			get { return new Guid("FAEFD9EC-3560-45AD-8E45-31876985E663"); }
		}

		/// <summary>
		/// Connections
		/// </summary>
		public static Guid Connections
		{
			get { return new Guid("BF941917-6860-404A-9DC3-E454592EDDBF"); }
		}

		/// <summary>
		/// Grid Collections
		/// </summary>
		public static Guid GridCollections
		{
			get { return new Guid("8780771A-77E4-48E3-85F9-B39F7417908F"); }
		}

		/// <summary>
		/// Comparison Manifests
		/// </summary>
		public static Guid ComparisonManifests
		{
			get { return new Guid("2C953CA5-C296-4D67-8E60-2319EECE7125"); }
		}

		/// <summary>
		/// Validation Manifests
		/// </summary>
		public static Guid ValidationManifests
		{
			// Guid parsing ignores case, so this lowercase literal compares equal to the same
			// value written in uppercase.
			get { return new Guid("e3d52a28-d1e0-49e1-958f-9cbebb89e6c1"); }
		}

		/// <summary>
		/// Data Generation Solutions
		/// </summary>
		public static Guid DataGenerationSolutions
		{
			get { return new Guid("F70F39E9-6103-443B-87CA-7085B66ABA47"); }
		}

		/// <summary>
		/// Directories
		/// </summary>
		public static Guid Directories
		{
			get { return new Guid("FF8CE7CB-7B56-4BB7-A8CE-C2A7A5B860E3"); }
		}
	}
}
