/*
 * Declares a suite wizard that modifies one existing test.
 */
namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestModifierWizard : ITestSuiteWizard
	{
		void ModifyTest(ITest targetTest);
	}
}
