/*
 * Lists the two location kinds, OnPremises or Azure, that an Ssas2016 source can have.
 */
namespace GarbeNix.UI.Sql.Enums
{
	public enum Ssas2016LocationType
	{
		OnPremises,
		Azure
	}
}
