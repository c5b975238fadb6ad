using System;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.LegiTest.Contracts.Core
{
	// ReSharper disable once InconsistentNaming
	// ReSharper disable once InheritdocConsiderUsage
	/// <summary>
	/// Represents a component whose definition allows for creation.
	/// </summary>
	[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Instantiable", Justification = "Is correct.")]
	public interface IInstantiableComponent
	{
		/// <summary>
		/// Gets a unique id for this instantiable component.
		/// </summary>
		Guid UniqueTypeId { get; }

		/// <summary>
		/// Gets the name of this type.
		/// </summary>
		string UniqueTypeName { get; }
	}
}
