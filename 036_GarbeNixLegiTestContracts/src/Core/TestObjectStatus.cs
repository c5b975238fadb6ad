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
		Suppressed,

		// Names the state tracker, the results clients and the coverage calculation use for the same states.
		NotDefined = Unknown,
		InProgress = Running,
		Passed = Completed,
		NotStarted = Untested
	}
}
