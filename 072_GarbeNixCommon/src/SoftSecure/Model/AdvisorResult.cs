/*
 * Advisor outcomes; Success has value 0, so it is the default.
 */
namespace GarbeNix.Common.SoftSecure.Model
{
	public enum AdvisorResult
	{
		Success,
		Unknown,
		GeneralFailure,
		ServiceUnavailable,
		UnableToConnect,
		AccountOverLimit
	}
}
