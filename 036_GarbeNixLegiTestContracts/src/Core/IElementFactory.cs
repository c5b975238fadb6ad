using System;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Provides mechanism for building elements that can be instantiated in a test.
	/// </summary>
	public interface IElementFactory
	{
		/// <summary>
		/// Gets the display name of the type of element.
		/// </summary>
		string Name { get; }

		/// <summary>
		/// Gets a string description of the geometry that can be used to represent this type.
		/// </summary>
		string IconGeometry { get; }

		/// <summary>
		/// Gets the test category in which this element should appear under.
		/// </summary>
		ITestCategory TestCategory { get; }

		/// <summary>
		/// Gets the type id of this element.
		/// </summary>
		Guid UniqueTypeId { get; }

		/// <summary>
		/// Whether this instance should be listed with other items in the toolbox.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Listable", 
			Justification = "Is correct.")]
		bool IsListable { get; }

		/// <summary>
		/// Tells whether elements built by this factory implement T. The type is given only as a
		/// type argument, so no parameter supplies it.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter", Justification = "Is correct.")]
		bool Implements<T>();
	}
}
