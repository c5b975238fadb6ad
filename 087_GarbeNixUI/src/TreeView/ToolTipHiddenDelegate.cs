/*
 * A parameterless callback, with no return value, for when a tooltip is hidden.
 */
namespace GarbeNix.UI.TreeView
{
	public delegate void ToolTipHiddenDelegate();
}
