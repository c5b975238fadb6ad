/*
 * Describes one breadcrumb entry: a title, an optional glyph, a caller-defined tag, and tooltip
 * text and image. Only Tag can be changed after construction.
 */
using System.Drawing;

namespace GarbeNix.UI.CommandLinks
{
	public class BreadcrumbTrailItem
	{
		/// <summary>
		/// The shorter overloads leave the glyph, tag and tooltip image null and set the tooltip to
		/// an empty string.
		/// </summary>
		public BreadcrumbTrailItem(string title)
			: this(title, null, null, string.Empty, null) { }

		public BreadcrumbTrailItem(string title, Image glyph)
			: this(title, glyph, null, string.Empty, null) { }

		public BreadcrumbTrailItem(string title, Image glyph, object tag, string toolTip, Image toolTipImage)
		{
			Title = title;
			Glyph = glyph;
			Tag = tag;
			Tooltip = toolTip;
			ToolTipImage = toolTipImage;
		}

		public Image Glyph { get; private set; }

		public object Tag { get; set; }

		public string Title { get; private set; }

		public string Tooltip { get; private set; }

		public Image ToolTipImage { get; private set; }
	}
}
