/*
 * Final tooltip placement: the side of the anchor, centred or offset.
 */
namespace GarbeNix.UI.ToolTip
{
	internal enum ToolTipWindowResolvedAnchorType
	{
		BottomCentered,
		BottomOffset,
		TopCentered,
		TopOffset,
		LeftCentered,
		LeftOffset,
		RightCentered,
		RightOffset
	}
}
