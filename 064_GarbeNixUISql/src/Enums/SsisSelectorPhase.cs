/*
 * Lists the two steps of SSIS selection: choosing the source, then entering passwords.
 */
namespace GarbeNix.UI.Sql.Enums
{
	public enum SsisSelectorPhase
	{
		SelectingSource,
		EnteringPasswords
	}
}
