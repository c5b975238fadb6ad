/*
 * Test wizard that adds a historical-results read step and a scalar comparison on its result to a
 * test. `CreateEditor` creates and keeps the editor control. `ModifyTest` then reads that
 * control's view model, so it requires `CreateEditor` to have been called on the same instance
 * first. `CreateFactory` registers the wizard under the miscellaneous category.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assertions;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Schema;

namespace GarbeNix.LegiTest.Core.Wizards
{
	/// <summary>
	/// This test wizard allows the test author to use historical results in a test.
	/// </summary>
	public class ReadHistoricalResultsTestWizard : ITestModifierWizard, ITestSuiteWizard
	{
		/// <summary>
		/// The most recent editor created, and the only link `ModifyTest` has to the user's
		/// choices.
		/// </summary>
		private ReadHistoricalResultsTestWizardControl _control;

		public ReadHistoricalResultsTestWizard()
		{
		}

		public WizardEditor CreateEditor(ITestSuite targetSuite, ITestGroup targetGroup,
			ITest targetTest)
		{
			if(null == targetSuite)
			{
				throw new ArgumentNullException(nameof(targetSuite));
			}
			if(null == targetGroup)
			{
				throw new ArgumentNullException(nameof(targetGroup));
			}
			// `targetTest` is not checked and may be null here.
			_control = new ReadHistoricalResultsTestWizardControl(targetSuite, targetGroup, targetTest);
			return _control;
		}

		public void ModifyTest(ITest targetTest)
		{
			if(null == targetTest)
			{
				throw new ArgumentNullException(nameof(targetTest));
			}
			var viewModel = _control.ViewModel as ReadHistoricalResultsTestWizardControlViewModel;
			if(viewModel == null)
			{
				// Thrown when the control's view model is not the historical-results type this
				// wizard reads.
				throw new InvalidOperationException();
			}
			ModifyTest(viewModel, targetTest);
		}

		private static void ModifyTest(ReadHistoricalResultsTestWizardControlViewModel viewModel, ITest test)
		{
			var viewModelConverterType = viewModel.DetermineSelectedAssertValueType();
			// With no selected comparison resource, the comparable key becomes an empty string
			// rather than null.
			var viewModelResourceKey = viewModel.SelectedComparisonResource == null ? null : viewModel.SelectedComparisonResource.Item as ITestResource;
			var viewModelResourceKeyString = viewModelResourceKey == null ? string.Empty : viewModelResourceKey.ResourceKey;
			var historicalAction = viewModel.CreateHistoricalResultsAction();
			// The assertion compares the resource the historical action writes
			// (`TargetResourceKey`) with the selected resource, using a comparison type derived
			// from the chosen value type.
			var testAssertion = new ScalarComparisonAssertion
			{
				ResourceKey = historicalAction.TargetResourceKey,
				ComparableValueSource = ComparableValueSource.Resource,
				ComparableResourceKey = viewModelResourceKeyString,
				ComparisonType = ScalarComparisonAssertion.GetComparisonType(viewModelConverterType)
			};
			// The action goes into the first track that has no steps. For example, with tracks of
			// 2 and 0 steps it goes into the second. If every track already has steps, a new track
			// holding only this action is appended.
			var activeTrack = test.ExecutionTracks.FirstOrDefault(x => !x.Steps.Any());
			if(null == activeTrack)
			{
				activeTrack = new TestExecutionTrack(new List<ITestStepAction> {historicalAction});
				test.ExecutionTracks.Add(activeTrack);
			}
			else
			{
				activeTrack.Steps.Add(historicalAction);
			}
			test.Assertions.Add(testAssertion);
		}

		/// <summary>
		/// The factory builds a new wizard for each use, so each one gets its own `_control`.
		/// </summary>
		public static ITestSuiteWizardFactory CreateFactory()
		{
			return new TestSuiteWizardFactory(
				Strings.ReadHistoricalResultsTestWizard_CreateFactory_Read_Historical_Results_Wizard,
				MiscellaneousTestCategory.Instance,
				() => new ReadHistoricalResultsTestWizard(),
				"M69.232,21.629999 C71.063001,21.629999 72.863001,21.768999 74.624001,22.025999 L74.624001,53.375 94.996,53.375 C95.360001,55.115999 95.554001,56.919001 95.554001,58.768 95.554001,60.615999 95.360001,62.419001 94.996,64.159998 L63.839001,64.159998 63.839001,22.028 C65.600001,21.770999 67.399001,21.629999 69.232,21.629999 z M69.231001,0 C101.689,0 128,26.311999 128,58.768 128,91.225 101.689,117.537 69.231001,117.537 L69.231001,106.722 C95.672001,106.722 117.184,85.210001 117.184,58.768 117.184,32.326999 95.672001,10.815 69.231001,10.815001 42.790001,10.815 21.271,32.322999 21.271,58.764997 L31.762001,48.226 31.762001,65.742998 15.889,81.615999 0,65.742998 0.0019989014,48.226 10.487,58.764997 C10.487,26.307999 36.773001,0 69.231001,0 z"
				);
		}
	}
}
