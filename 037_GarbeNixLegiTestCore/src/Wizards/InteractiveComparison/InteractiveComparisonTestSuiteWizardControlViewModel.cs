/*
 * Wizard view model that guards moving forward from the LeftDetails step. It delegates the check
 * to the inner comparison view model, which must be assigned through InnerControlViewModel.
 */
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Core.Wizards.InteractiveComparison
{
    public class InteractiveComparisonTestSuiteWizardControlViewModel : WizardEditorViewModel<InteractiveComparisonWizardStep>
    {
        public InteractiveComparisonControlViewModel InnerControlViewModel { get; set; }

        public InteractiveComparisonTestSuiteWizardControlViewModel(
            IDispatcher dispatcher,
            IExtendedDialogProvider dialogProvider,
            ITestSuite targetSuite, 
            ITestGroup targetGroup, 
            ITest targetTest) : base(dispatcher,dialogProvider,targetSuite,targetGroup,targetTest)
        {
            RegisterForwardValidator(InteractiveComparisonWizardStep.LeftDetails, Validate);
        }

        private void Validate(System.Action onComplete)
        {
            // With no inner view model, or a failed validation, onComplete is never called.
            if (InnerControlViewModel == null)
                return;

            if(InnerControlViewModel.Validate())
                onComplete();
        }
    }
}
