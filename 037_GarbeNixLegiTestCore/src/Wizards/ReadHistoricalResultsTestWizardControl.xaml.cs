namespace GarbeNix.LegiTest.Core.Wizards
{
    using System.Collections.Generic;

    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Core.Properties;
    using GarbeNix.Common;
    using Telerik.Windows.Controls;

    using Microsoft.VisualStudio.Shell;

    using GarbeNix.UI.VisualStudioExtensibility.Helper;
    using JetBrains.Annotations;


    /// <summary>
    /// Represents the UI for a wizard that assist in creating a read historical results test.
    /// </summary>
    [UsedImplicitly]
    public partial class ReadHistoricalResultsTestWizardControl
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ReadHistoricalResultsTestWizardControl"/> class.
        /// </summary>
        /// <param name="targetSuite">
        /// The target suite.
        /// </param>
        /// <param name="targetGroup">
        /// The target group.
        /// </param>
        /// <param name="targetTest">
        /// The target test.
        /// </param>
        [UsedImplicitly]
        public ReadHistoricalResultsTestWizardControl(
            ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest)
            : base(() => LoadPages())
        {
            // Builds the XAML-declared tree first, so the named elements exist before the view
            // model is created and bound.
            InitializeComponent();

            ViewModel = new ReadHistoricalResultsTestWizardControlViewModel(
                DispatcherWrapper, 
                VsDialogProviderFactory.CreateDialogProvider(
                    this,
                    Strings.ReadHistoricalResultsTestWizardControl_ReadHistoricalResultsTestWizardControl_Read_Historical_Results_Wizard), 
                targetSuite, 
                targetGroup, 
                targetTest);

            // The data context is set after the view model exists, so bindings resolve against it
            // and not against a null context.
            DataContext = ViewModel;
            // Loading is deferred until the control is in the visual tree, because the view
            // model's Load may rely on the dialog provider and dispatcher being attached to a live
            // window.
            Loaded += OnLoaded;
        }

        /// <summary>
        /// Loads the view model once the control has been loaded.
        /// </summary>
        private void OnLoaded(object sender, System.Windows.RoutedEventArgs e)
        {
            // Unsubscribes first because Loaded can fire again when the control is re-parented or
            // re-shown, and Load must run only once per instance.
            Loaded -= OnLoaded;

            // ViewModel is typed by the base class, so the cast is needed to reach Load; if it is
            // not this view model type, nothing is loaded.
            var viewModel = ViewModel as ReadHistoricalResultsTestWizardControlViewModel;
            viewModel?.Load();
        }

        /// <summary>
        /// Load the set of pages to be displayed in the wizard.
        /// </summary>
        /// <returns>
        /// Returns an enumerable of wizard pages.
        /// </returns>
        private static IEnumerable<IWizardPage<ReadHistoricalResultsTestWizardStep>> LoadPages()
        {
            // The order of the yields is the order of the wizard pages, so moving one changes the
            // step sequence the user walks through.
            yield return new WizardPage<ReadHistoricalResultsTestWizardStep>(
                Strings.ReadHistoricalResultsTestWizardControl_LoadPages_Source_Assertion,
                Strings.ReadHistoricalResultsTestWizardControl_LoadPages_Select_an_assertion_for_which_you_would_like_to_retrieve_a_result,
                ReadHistoricalResultsTestWizardStep.SelectAssertion);
            yield return new WizardPage<ReadHistoricalResultsTestWizardStep>(
                Strings.ReadHistoricalResultsTestWizardControl_LoadPages_Retrieval_Mode,
                Strings.ReadHistoricalResultsTestWizardControl_LoadPages_Identify_the_test_run_from_which_you_would_like_to_retrieve_a_result,
                ReadHistoricalResultsTestWizardStep.SelectRetrievalMode);
            yield return new WizardPage<ReadHistoricalResultsTestWizardStep>(
                Strings.ReadHistoricalResultsTestWizardControl_LoadPages_Comparable_Resource,
                Strings.ReadHistoricalResultsTestWizardControl_LoadPages_Choose_a_resource_to_compare_your_historical_result_against,
                ReadHistoricalResultsTestWizardStep.SelectComparableResource);
            yield return new WizardPage<ReadHistoricalResultsTestWizardStep>(
                Strings.ReadHistoricalResultsTestWizardControl_LoadPages_Default_Value,
                Strings.ReadHistoricalResultsTestWizardControl_LoadPages_Provide_a_value_or_select_a_resource_to_be_used_as_the_default_value_when_no_result_can_be_retrieved,
                ReadHistoricalResultsTestWizardStep.SelectDefaultValue);
        }

        /// <summary>
        /// Handles changes to the Number Of Runs box.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The event data.</param>
        private void OnNumberOfRunsChanged(object sender, RadRangeBaseValueChangedEventArgs e)
        {
            var numericUpDown = sender as RadNumericUpDown;
            if (numericUpDown == null)
            {
                return;
            }

            // When the box is cleared, its text is empty while Value may be null; resetting to 1
            // keeps a usable run count instead of leaving it blank.
            if (string.IsNullOrWhiteSpace(numericUpDown.ContentText))
            {
                numericUpDown.Value = 1;
            }
        }
    }
}
