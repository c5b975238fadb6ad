namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Outcome or progress of a test object in a run.
	/// </summary>
	public enum TestObjectStatus
	{
		Unknown,
		Running,
		Completed,
		Failed,
		Inconclusive,
		Skipped,
		Untested,
		Suppressed
	}
}
