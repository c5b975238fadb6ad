namespace GarbeNix.UI.ToolTip
{
	/// <summary>
	/// Describes the means with which the tooltip window will be placed relative to the anchor element.
	/// </summary>
	public enum ToolTipWindowAnchorType
	{
		/// <summary>Over the bottom along its X center, lying below the element.</summary>
		BottomTopCentered = 0,
		/// <summary>Over the bottom along its Y center plus offset, lying below the element.</summary>
		BottomTopOffset = 1,
		/// <summary>Over the left along its Y center, lying to the left of the element. If the ratio is not portrait, then performs the equivalent vertically positioned <see cref="BottomTopCentered"/>.</summary>
		LeftRightCentered = 2,
		/// <summary>Over the left along its Y center plus offset, lying to the left of the element. If the ratio is not portrait, then performs the equivalent vertically positioned <see cref="BottomTopOffset"/>.</summary>
		LeftRightOffset = 3
	}
}
