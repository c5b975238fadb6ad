/*
 * Declares a catalog of extension points: factories for assertions, assets and step actions, asset
 * gatherers, suite wizard factories, and a list of exception types.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestElementCatalog
	{
		/// <summary>
		/// Each suppression keeps the nested IEnumerable of IElementFactory form instead of adding
		/// an alias interface for it.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification="Creating an interface to alias a generic not beneficial.")]
		IEnumerable<IElementFactory<ITestAssertion>> AssertionFactories { get; }

		[SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification="Creating an interface to alias a generic not beneficial.")]
		IEnumerable<IElementFactory<ITestAsset>> AssetFactories { get; }
		IEnumerable<ITestAssetGatherer> AssetGatherers { get; }

		[SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification="Creating an interface to alias a generic not beneficial.")]
		IEnumerable<IElementFactory<ITestStepAction>> TestStepFactories { get; }

		[SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification="Creating an interface to alias a generic not beneficial.")]
		IEnumerable<ITestSuiteWizardFactory> TestSuiteWizardFactories { get; }

		/// <summary>
		/// TestExceptions yields Type objects, not exception instances.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification="Creating an interface to alias a generic not beneficial.")]
		IEnumerable<Type> TestExceptions { get; }
	}
}
