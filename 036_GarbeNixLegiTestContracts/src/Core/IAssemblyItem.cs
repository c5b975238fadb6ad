using System;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Thin wrapper around the complications of assembly storage.
	/// </summary>
	public interface IAssemblyItem
	{
		/// <summary>
		/// Identity of the stored assembly record.
		/// </summary>
		long Id { get; set; }

		/// <summary>
		/// Unique id of the entry point assembly this item belongs to.
		/// </summary>
		Guid EntryPointUniqueId { get; set; }

		/// <summary>
		/// Raw assembly bytes.
		/// </summary>
		[SuppressMessage("Microsoft.Performance", "CA1819:PropertiesShouldNotReturnArrays", Justification = "Is appropriate for binary content.")]
		byte[] Content { get; set; }

		/// <summary>
		/// Gets or sets whether this instance represents the designated entry point assembly.
		/// </summary>
		bool IsEntryPoint { get; set; }

		/// <summary>
		/// Gets or sets the name of the assembly.
		/// </summary>
		string Name { get; set; }

		/// <summary>
		/// Gets or sets the version of the assembly.
		/// </summary>
		string AssemblyVersion { get; set; }

		/// <summary>
		/// Gets or sets the date that this assembly was last published to this test suite.
		/// </summary>
		DateTime LastPublishedDate { get; set; }
	}
}
