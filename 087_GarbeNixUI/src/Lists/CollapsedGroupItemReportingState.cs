/*
 * How a collapsed group reports its item selection: none, all or none selected.
 */
namespace GarbeNix.UI.Lists
{
	public enum CollapsedGroupItemReportingState
	{
		None = 0,
		SelectedAll = 1,
		SelectedNone = 2
	}
}
