/*
 * What clicking a list item does: nothing, toggle, or check or uncheck all.
 */
namespace GarbeNix.UI.Lists
{
	public enum ItemClickAction
	{
		None = 0,
		ToggleCheck = 1,
		ToggleState = 2,
		CheckAll = 3,
		UncheckAll = 4
	}
}
