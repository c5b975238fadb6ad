/*
 * Outcomes of an update check; the default value 0 is UpdateRequired.
 */
namespace GarbeNix.Common.SoftSecure.Model
{
	public enum UpdateResult
	{
		UpdateRequired,
		UpdateNotRequired,
		LicenseDeleted,
		ServiceUnavailable,
		GeneralFailure
	}
}
