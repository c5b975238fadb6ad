/*
 * Builds the SSIS test suite wizard UI. The base wizard editor is given LoadPages as the source of
 * its pages. The constructor loads the XAML, creates a view model from the target suite, group and
 * test plus the source and action providers, and binds that view model as the data context. The
 * four pages map to steps for choosing a source, picking packages, entering passwords and setting
 * generation options.
 */
using GarbeNix.Common.Sql.Interface;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Wizards;
using GarbeNix.UI.VisualStudioExtensibility.Helper;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Windows;

namespace GarbeNix.LegiTest.Ssis
{
    /// <summary>
    /// Interaction logic for SsisTestSuiteWizardControl.xaml
    /// </summary>
    public partial class SsisTestSuiteWizardControl : WizardEditor<SsisTestSuiteWizardStep>
    {
        
        /// <summary>
        /// Initializes a new instance of the <see cref="SsisTestSuiteWizardControl" /> class.
        /// </summary>
        /// <param name="targetSuite">The target suite.</param>
        /// <param name="targetGroup">The target group.</param>
        /// <param name="targetTest">The target test.</param>
        /// <param name="sourceProvider">The source provider.</param>
        /// <param name="actionProvider">The action provider.</param>
        public SsisTestSuiteWizardControl(ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest, ISsisSourceProvider sourceProvider, ISsisActionProvider actionProvider)
            : base(LoadPages)
        {
            this.InitializeComponent();
            // The dialog provider is created for this control and titled with the wizard's
            // localized title. The view model gets the dispatcher wrapper and all five constructor
            // arguments unchanged.
            var viewModel = new SsisTestSuiteWizardControlViewModel(this.DispatcherWrapper,
                VsDialogProviderFactory.CreateDialogProvider(this, Properties.Strings.SsisTestSuiteWizardControl_SsisTestSuiteWizardControl_SSIS_Test_Wizard), targetSuite,
                targetGroup, targetTest, sourceProvider, actionProvider);
            this.ViewModel = viewModel;
            // The data context is the same instance just stored in ViewModel, so XAML bindings and
            // code that uses ViewModel share one state.
            this.DataContext = this.ViewModel;
        }
        
        /// <summary>
        /// This is an iterator, so pages are created only when the base editor enumerates it, and a
        /// new set is built on each enumeration. The yield order sets the page order, from
        /// SelectSource through SpecifyOptions.
        /// </summary>
        private static IEnumerable<IWizardPage<SsisTestSuiteWizardStep>> LoadPages()
        {
            // Each page pairs a localized title and description with the step value it represents.
            yield return new WizardPage<SsisTestSuiteWizardStep>(Properties.Strings.SsisTestSuiteWizardControl_LoadPages_Specify_source, 
                Properties.Strings.SsisTestSuiteWizardControl_LoadPages_Specify_the_source_of_the_packages_to_load, 
                SsisTestSuiteWizardStep.SelectSource);

            yield return new WizardPage<SsisTestSuiteWizardStep>(Properties.Strings.SsisTestSuiteWizardControl_LoadPages_Select_packages, 
                Properties.Strings.SsisTestSuiteWizardControl_LoadPages_Select_the_packages_to_test, 
                SsisTestSuiteWizardStep.SelectPackages);

            yield return new WizardPage<SsisTestSuiteWizardStep>(Properties.Strings.SsisTestSuiteWizardControl_LoadPages_Enter_passwords, 
                Properties.Strings.SsisTestSuiteWizardControl_LoadPages_Enter_the_password_for_any_packages_that_are_password_protected, 
                SsisTestSuiteWizardStep.EnterPasswords);

            yield return new WizardPage<SsisTestSuiteWizardStep>(Properties.Strings.SsisTestSuiteWizardControl_LoadPages_Specify_options, 
                Properties.Strings.SsisTestSuiteWizardControl_LoadPages_Specify_the_options_for_test_generation,
                SsisTestSuiteWizardStep.SpecifyOptions);
        }
    }
}
