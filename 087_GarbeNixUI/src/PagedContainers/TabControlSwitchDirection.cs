/*
 * Direction of a tab switch: forward or back.
 */
namespace GarbeNix.UI.PagedContainers
{
	public enum TabControlSwitchDirection
	{
		Forward = 0,
		Back = 1
	}
}
