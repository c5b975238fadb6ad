using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.LegiTest.Contracts.Core
{
	// ReSharper disable once InconsistentNaming
	/// <summary>
	/// Defines an item which can have parameterized properties.
	/// </summary>
	[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Parameterizable", Justification = "Is a perfectly cromulent word")]
	public interface IParameterizableObject : ITestObject, INotifyPropertyChanged, INamedComponent
	{
		// ReSharper disable once InconsistentNaming
		/// <summary>
		/// Gets the names of the properties that should have dynamic update content.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Parameterizable", Justification = "Is correct.")]
		System.Collections.Generic.IEnumerable<string> ParameterizablePropertyNames { get; }
	}
}
