using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Wizards
{
    /// <summary>
    /// Provides a test suite wizard that provides a default set of configuration options.
    /// </summary>
    /// <remarks>
    /// This instance has no senders or receivers registered with the editor.
    /// </remarks>
    public class BlankTestSuiteWizard : ITestSuiteWizard
    {
        /// <summary>
        /// Creates the editor.
        /// </summary>
        /// <param name="targetSuite">The target suite, which defines the category to use in the wizard.</param>
        /// <param name="targetGroup">The target group, if specified by user.</param>
        /// <param name="targetTest">The target test, if specified by user.</param>
        /// <returns>
        /// The wizard editor a valid value or <see langword="null" />.
        /// If the editor is not valid, it will cancel the wizard.
        /// </returns>
        public WizardEditor CreateEditor(ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest)
        {
            // Returning null means no editor is shown; per the contract this cancels the wizard.
            return null;
        }
    }
}
