using System.Windows;
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Wizards;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Ssrs
{
    /// <summary>
    /// Provides the editor for an <see cref="SsrsTestSuiteWizard"/>.
    /// </summary>
    public partial class SsrsTestSuiteWizardControl : WizardEditor<SsrsTestSuiteWizardStep>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SsrsTestSuiteWizardControl"/> class.
        /// </summary>
        /// <param name="targetSuite">The test suite in which to place the test item.</param>
        /// <param name="targetGroup">If applicable, the test group to which this will be added.</param>
        /// <param name="targetTest">If applicable, the test to modify.</param>
        public SsrsTestSuiteWizardControl(ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest) : base(LoadPages)
        {
            InitializeComponent();
            // The view model needs the dispatcher and a dialog provider owned by this control, so
            // it is created after InitializeComponent has built the control.
            SsrsTestSuiteWizardControlViewModel vm = new SsrsTestSuiteWizardControlViewModel(DispatcherWrapper, VsDialogProviderFactory.CreateDialogProvider(this, StringResources.SsrsTestSuiteWizardControl_SsrsTestSuiteWizardControl_SSRS_Test_Wizard), targetSuite, targetGroup, targetTest);

            // ViewModel is what the wizard casts back when modifying the test; DataContext is what
            // the XAML bindings use. Both must hold the same instance.
            this.ViewModel = vm;
            this.DataContext = vm;
        }

        /// <summary>
        /// The yield order sets the page order: server, then report, then parameters, then which
        /// checks to run. Each later page depends on choices made on earlier ones.
        /// </summary>
        private static IEnumerable<IWizardPage<SsrsTestSuiteWizardStep>> LoadPages()
        {
            yield return new WizardPage<SsrsTestSuiteWizardStep>(
                StringResources.SsrsTestSuiteWizardControl_LoadPages_Specify_server,
                StringResources.SsrsTestSuiteWizardControl_LoadPages_Specify_the_SSRS_server_to_connect_to,
                SsrsTestSuiteWizardStep.ConnectToServer);

            yield return new WizardPage<SsrsTestSuiteWizardStep>(
                StringResources.SsrsTestSuiteWizardControl_LoadPages_Select_report,
                StringResources.SsrsTestSuiteWizardControl_LoadPages_Select_the_report_to_execute,
                SsrsTestSuiteWizardStep.ChooseReport);

            yield return new WizardPage<SsrsTestSuiteWizardStep>(
                StringResources.SsrsTestSuiteWizardControl_LoadPages_Enter_parameters,
                StringResources.SsrsTestSuiteWizardControl_LoadPages_Enter_the_parameters_for_the_report,
                SsrsTestSuiteWizardStep.EnterParameters);

            // The last page is where the timing limit and the value check are chosen; the wizard
            // reads those choices in ModifyTest.
            yield return new WizardPage<SsrsTestSuiteWizardStep>(
                StringResources.SsrsTestSuiteWizardControl_LoadPages_Specify_tests,
                StringResources.SsrsTestSuiteWizardControl_LoadPages_Select_the_tests_to_run,
                SsrsTestSuiteWizardStep.SelectTests);
        }
    }
}
