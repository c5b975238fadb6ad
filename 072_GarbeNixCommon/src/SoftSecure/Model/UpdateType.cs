/*
 * Update kinds are ranked 10 to 40, so no member has value 0 and default(UpdateType) matches none
 * of them.
 */
namespace GarbeNix.Common.SoftSecure.Model
{
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "Non-sensical here")]
	public enum UpdateType
	{
		Fix = 10,
		Change = 20,
		MinorFeature = 30,
		MajorFeature = 40
	}
}
