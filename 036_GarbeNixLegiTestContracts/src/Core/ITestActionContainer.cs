using System.Collections.Generic;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Defines a container of test actions such as a test element or test.
	/// </summary>
	public interface ITestActionContainer : ITestAssetContainer
	{
		/// <summary>
		/// Gets the list of available test resources in this test.
		/// </summary>
		IEnumerable<ITestResource> GetAvailableTestResources(ITestElement element);

		/// <summary>
		/// Gets the elements that precede the provided element in this test.
		/// </summary>
		IEnumerable<ITestElement> GetPrecedingElements(ITestElement element);

		/// <summary>
		/// Revalidates all included contributors.
		/// </summary>
		/// <remarks>Invoked whenever an asset delete occurs.</remarks>
		void Revalidate(IList<IAssetUsage> assetUsages, IParameterProvider parameterProvider);
	}
}
