/*
 * Enumerates numeric outcome codes; Success is zero, most failures are negative, and Unknown,
 * Failure and the license and lookup errors are positive.
 */
namespace GarbeNix.LegiTest.Contracts.Core
{
	public enum CommandLineResult
	{
		InvalidUserNameOrPassword = -13,
		WorkingDirectory = -12,
		NUnitFailure = -11,
		MSTestFailure = -10,
		FailedAtRunTests = -9,
		FailedAtRunAllFrameWorks = -8,
		MissingTaskScheduler = -7,
		MissingMSTestRunner = -6,
		MissingNUnitTestRunner = -5,
		JsonError = -3,
		UnknownErrorState = -2,
		Error = -1,
		Success = 0,
		Unknown = 1, 
		Failure = 2,

		LicenseError = 5,
		NoAssemblyFound = 6,
		MissingLegiTestCommandLine = 7
	}
}
