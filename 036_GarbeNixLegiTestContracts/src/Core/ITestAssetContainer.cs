/*
 * Declares an object that owns an asset collection and can enumerate all its test elements;
 * GetAllElements stays a method because it may be costly.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestAssetContainer : ITestObject
	{
		ITestAssetCollection Assets { get; }

		[SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification="Potential high cost operation.")]
		IEnumerable<ITestElement> GetAllElements();
	}
}
