/*
 * Lists step kinds in declared order from group setup to group teardown, with None as zero.
 */
namespace GarbeNix.LegiTest.Contracts.Core
{
	public enum TestStepType
	{
		None,
		TestGroupSetup,
		TestLevelSetup,
		TestSetup,
		Test,
		Assert,
		TestTeardown,
		TestLevelTeardown,
		TestGroupTeardown
	}
}
