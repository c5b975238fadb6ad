/*
 * Declares a wizard that builds an editor for a target suite, group and test.
 */
namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestSuiteWizard
	{
		WizardEditor CreateEditor(ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest);
	}
}
