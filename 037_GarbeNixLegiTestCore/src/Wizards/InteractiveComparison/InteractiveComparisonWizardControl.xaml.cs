using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Wizards.InteractiveComparison
{
    /// <summary>
    /// Interaction logic for InteractiveComparisonWizardControl.xaml
    /// </summary>
    public partial class InteractiveComparisonWizardControl
    {
        /// <summary>
        /// Set once in the constructor; Validate and CreateDataComparisonInfo rely on its
        /// InnerControlViewModel having been assigned there.
        /// </summary>
        private readonly InteractiveComparisonTestSuiteWizardControlViewModel _viewModel;

        public InteractiveComparisonWizardControl(
            ITestSuite targetSuite,
            ITestGroup targetGroup, 
            ITest targetTest,
            DataComparisonInfo comparisonInfo)
            : base(Enumerable.Empty<IWizardPage<InteractiveComparisonWizardStep>>)
        {
            // Must run first so InnerControl exists before CreateViewModel is called on it below.
            InitializeComponent();

            DesiredMinimumWidth = 1000;
            DesiredMinimumHeight = 800;
            
            var dialogProvider = VsDialogProviderFactory.CreateDialogProvider(
                this,
                "Interactive Comparison Test Wizard");

            _viewModel = new InteractiveComparisonTestSuiteWizardControlViewModel(
                DispatcherWrapper,
                dialogProvider,
                targetSuite,
                targetGroup,
                targetTest);

            // The same instance is kept both as the base ViewModel and as the typed field, so the
            // wizard host and this class see one view model.
            ViewModel = _viewModel;
            DataContext = ViewModel;

            // Creates the InnerControl View Model and assign
            // it to the inner control itself. The resulting 
            // view model is then assigned to the view model
            // of this control
            InnerControl.CreateViewModel(
                DispatcherWrapper,
                dialogProvider, 
                comparisonInfo);

            // Must follow CreateViewModel, since InnerControl.ViewModel is only set by that call;
            // skipping it leaves Validate and CreateDataComparisonInfo working on a null view
            // model.
            _viewModel.InnerControlViewModel = 
                InnerControl.ViewModel;
        }

        /// <summary>
        /// Validates the contents of the source and comparison scopes along with
        /// identity column information
        /// </summary>
        /// <returns>true if validation greenlights</returns>
        public bool Validate()
        {
            // Validation is delegated entirely to the inner comparison view model; this control
            // adds no checks of its own.
            return _viewModel.InnerControlViewModel.Validate();
        }

        /// <summary>
        /// Used to create a data comparison info to be used by an
        /// outside consumer.
        /// </summary>
        /// <returns>Instance of <see cref="DataComparisonInfo"/></returns>
        public DataComparisonInfo CreateDataComparisonInfo()
        {
            return _viewModel.InnerControlViewModel.CreateDataComparisonInfo();
        }
    }
}
