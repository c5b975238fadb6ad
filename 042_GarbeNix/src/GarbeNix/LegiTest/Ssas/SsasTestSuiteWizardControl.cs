/*
 * Three-step wizard for creating SSAS tests. The base class gets its ordered pages from LoadPages.
 * The constructor builds the view model from the dispatcher wrapper, a titled dialog provider and
 * the target suite, group and test, then sets it as both DataContext and ViewModel. The database
 * drop-down loads its list lazily the first time it opens.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Ssas.Enums;
using GarbeNix.LegiTest.Ssas.Properties;
using GarbeNix.LegiTest.Ssas.ViewModels;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Ssas
{
    /// <summary>
    ///     Interaction logic for SsasTestSuiteWizardControl.xaml
    /// </summary>
    public partial class SsasTestSuiteWizardControl : WizardEditor<SsasTestSuiteWizardStep>
    {
        /// <summary>
        /// Kept so the drop-down handler can check DatabasesLoaded and start loading.
        /// </summary>
        private readonly SsasTestSuiteWizardControlViewModel _viewModel;

        public SsasTestSuiteWizardControl(ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest)
            : base(LoadPages)
        {
            InitializeComponent();
            // DispatcherWrapper is inherited from the base, whose constructor has already run at
            // this point.
            var viewModel = _viewModel = new SsasTestSuiteWizardControlViewModel(DispatcherWrapper,
                VsDialogProviderFactory.CreateDialogProvider(this, Strings.SsasTestSuiteWizardControl_SsasTestSuiteWizardControl_SSAS_Test_Wizard),
                targetSuite, targetGroup, targetTest);

            DataContext = ViewModel = viewModel;
        }

        /// <summary>
        ///     Load the ordered collection of pages for the Ssas test suite wizard interface.
        /// </summary>
        /// <returns>Ordered collection of wizard pages.</returns>
        private static IEnumerable<IWizardPage<SsasTestSuiteWizardStep>> LoadPages()
        {
            // Yield order sets the page order: server and database, then item selection, then test
            // options, each tied to its step value.
            yield return
                new GarbeNix.LegiTest.Core.Wizards.WizardPage<SsasTestSuiteWizardStep>(
                    Strings.SsasTestSuiteWizardControl_LoadPages_Specify_database,
                    Strings.SsasTestSuiteWizardControl_LoadPages_Specify_the_SSAS_server_and_database_to_connect_to,
                    SsasTestSuiteWizardStep.SpecifyServerAndDatabase);

            yield return new GarbeNix.LegiTest.Core.Wizards.WizardPage<SsasTestSuiteWizardStep>(
                Strings.SsasTestSuiteWizardControl_LoadPages_Select_items_to_test,
                Strings.SsasTestSuiteWizardControl_LoadPages_Select_the_items_to_test, SsasTestSuiteWizardStep.SelectItems);

            yield return new GarbeNix.LegiTest.Core.Wizards.WizardPage<SsasTestSuiteWizardStep>(
                Strings.SsasTestSuiteWizardControl_LoadPages_Specify_options,
                Strings.SsasTestSuiteWizardControl_LoadPages_Specify_types_of_test_to_create,
                SsasTestSuiteWizardStep.SpecifyOptions);
        }

        private void DatabasesDropDownOpened(object sender, System.EventArgs e)
        {
            // On the first opening, the list is closed at once so it does not show empty. Loading
            // starts, and the list reopens when loading completes. Later openings behave normally.
            if (!_viewModel.DatabasesLoaded)
            {
                DatabasesComboBox.IsDropDownOpen = false;
                // The reopen goes through DispatcherWrapper.Invoke because WPF control properties
                // must be set on the UI thread.
                _viewModel.LoadDatabases(() => DispatcherWrapper.Invoke(() => DatabasesComboBox.IsDropDownOpen = true));
            }
        }

    }
}
