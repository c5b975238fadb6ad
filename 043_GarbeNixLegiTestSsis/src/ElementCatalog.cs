/*
 * Publishes this assembly's test elements to the host through MEF. Only the test step property
 * yields entries: five factories, each building a new action from its lambda. Every other property
 * yields an empty sequence.
 */
namespace GarbeNix.LegiTest.Ssis
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel.Composition;

	using Core.Composition;

	using Contracts.Core;

	/// <summary>
	/// The host discovers this class by importing the ITestElementCatalog contract.
	/// </summary>
	[Export(typeof(ITestElementCatalog))]
	public class ElementCatalog : ITestElementCatalog
	{
		#region Properties

		public IEnumerable<IElementFactory<ITestAsset>> AssetFactories
		{
			get
			{
				yield break;
			}
		}

		public IEnumerable<ITestAssetGatherer> AssetGatherers
		{
			get
			{
				yield break;
			}
		}

		public IEnumerable<IElementFactory<ITestStepAction>> TestStepFactories
		{
			get
			{
				// Each enumeration of this property reruns the iterator, so callers get new
				// factory instances every time.
				yield return new ElementFactory<ITestStepAction>(() => new LoadPackageAction());
				yield return new ElementFactory<ITestStepAction>(() => new ExecutePackageAction());
				yield return new ElementFactory<ITestStepAction>(() => new ExecuteTaskAction());
				yield return new ElementFactory<ITestStepAction>(() => new GetPropertiesAction());
				yield return new ElementFactory<ITestStepAction>(() => new SetPropertiesAction());
			}
		}

		public IEnumerable<IElementFactory<ITestAssertion>> AssertionFactories
		{
			get
			{
				yield break;
			}
		}

		public IEnumerable<ITestSuiteWizardFactory> TestSuiteWizardFactories
		{
			get
			{
				yield break;
			}
		}

		public IEnumerable<Type> TestExceptions
		{
			get
			{
				yield break;
			}
		}
		#endregion
	}
}
