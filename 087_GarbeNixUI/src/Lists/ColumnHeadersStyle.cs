/*
 * Column header display: default or invisible.
 */
namespace GarbeNix.UI.Lists
{
	public enum ColumnHeadersStyle
	{
		Default = 0,
		Invisible = 1
	}
}
