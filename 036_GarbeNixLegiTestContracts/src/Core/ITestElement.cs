/*
 * Declares the shared contract for test elements: each belongs to a test, carries an error
 * configuration for expected exceptions, and can report the test resources available to it, the
 * elements before it, the asset ids it uses, and the elements that depend on it or that it draws
 * from.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Serialization;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestElement : IGenerationSource, IEditableElement, IInstantiableComponent, IParameterizableObject, ITestObject, IXElementSerializable
	{
		ITest OwningTest { get; set; }
		ITestElementErrorConfiguration ErrorConfiguration { get; }

		/// <summary>
		/// These getters stay methods, as the suppressions state, because computing them may be
		/// costly.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification="Potential high cost operation.")]
		IEnumerable<ITestResource> GetAvailableTestResources();

		[SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification="Potential high cost operation.")]
		IEnumerable<ITestElement> GetPrecedingElements();

		[SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification="Potential high cost operation.")]
		IEnumerable<Guid> GetUsedAssetUniqueIds();

		IEnumerable<ITestElement> FindDependentElements();
		IEnumerable<ITestElement> FindSourceElements();

		bool ThrowsException { get; }
	}
}
