/*
 * Declares a wizard that modifies a suite within a group and states whether it needs that target
 * group.
 */
namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestSuiteModifierWizard : ITestSuiteWizard
	{
		void ModifyTestSuite(ITestSuite targetSuite, ITestGroup targetGroup);

		bool RequiresTargetGroup { get; }
	}
}
