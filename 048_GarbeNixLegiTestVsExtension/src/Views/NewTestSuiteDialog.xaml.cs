using System.Runtime.InteropServices;
using System.Windows;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.VsExtension.ViewModels;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.VsExtension.Views
{
    /// <summary>
    /// The first step of the item wizard: the test framework and the kind of suite to create.
    /// </summary>
    [ComVisible(false)]
    public partial class NewTestSuiteDialog : Window
    {
        private readonly NewTestSuiteDialogViewModel _viewModel;

        public NewTestSuiteDialog(TestFrameworkType defaultType)
        {
            InitializeComponent();
            DataContext = _viewModel = new NewTestSuiteDialogViewModel(
                new DispatcherWrapper(Dispatcher),
                VsDialogProviderFactory.CreateDialogProvider(this, VsExtension.Resources.NewItemWizard_NewTestSuite),
                defaultType);
        }

        public ITestSuiteWizardFactory SelectedWizardFactory
        {
            get { return _viewModel.SelectedWizard; }
        }

        /// <summary>
        /// A new wizard from the chosen factory, or null when none is chosen.
        /// </summary>
        public ITestSuiteWizard SelectedWizard
        {
            get { return _viewModel.SelectedWizard?.CreateWizard(); }
        }

        public TestFrameworkType SelectedFrameworkType
        {
            get { return _viewModel.SelectedFrameworkType; }
        }
    }
}
