/*
 * Draws each status message as a colored card with an icon and wrapped white text, and sizes each
 * row to fit that wrapped text. DrawItem paints into an off-screen bitmap sized to the item bounds
 * and copies it to the target Graphics in one call; MeasureItem returns the row height from the
 * text's measured height.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using GarbeNix.Common.Messages;
using GarbeNix.UI.Events;
using GarbeNix.UI.Helper;

namespace GarbeNix.UI.Lists
{

	[Localizable(false)]
	public class StatusMessageListBoxRenderer : GenericSizableListBoxRenderer<StatusMessage>
	{
		#region Fields (6) 

		private const int BorderPadding = 8;
		private const int IconPadding = 4;
		private const int IconSize = 24;
		private const int ItemSpacing = 8;
		private const int RightSpacing = 8;

		#endregion Fields 

		#region Constructors (1) 

		public StatusMessageListBoxRenderer()
		{
		}

		#endregion Constructors 

		#region Methods (2) 

		public override void DrawItem(GenericSizableListBoxDrawItemEventArgs<StatusMessage> e)
		{
			if (e == null)
			{
				return;
			}

			var width = e.Bounds.Width;

			// cache buffer area as its accessed alot
			var bufferWidth = width;
			var bufferBounds = e.Bounds;

			// Painting off-screen and copying once means the row appears in a single draw; the
			// bitmap takes its resolution from e.Graphics.
			using (var buffer = new Bitmap(bufferWidth, bufferBounds.Height, e.Graphics))
			{
				using (var g = Graphics.FromImage(buffer))
				{
					// The card is narrowed by RightSpacing, leaving a white strip on the right.
					width = width - RightSpacing;
					g.SmoothingMode = SmoothingMode.AntiAlias;
					g.TextRenderingHint = TextRenderingHint.AntiAlias;
					var itemBounds = new Rectangle(0, 0, width, e.Bounds.Height);
					g.FillRectangle(Brushes.White, 0, 0, buffer.Width, buffer.Height);

					var item = e.Item;

					// The bottom ItemSpacing pixels stay white as the gap between cards.
					var rect = new Rectangle(0, 0, itemBounds.Width, itemBounds.Height - ItemSpacing);
					using (var brush = new SolidBrush(item.MessageType.GetFillColor()))
					{
						g.FillRectangle(brush, rect);
					}

					// With bounds 300 wide, width is 292 and the text gets 248 px starting at x
					// 36; the zero height lets DrawString wrap without a height limit.
					var textSize = width - (BorderPadding + IconSize + IconPadding + RightSpacing);
					g.DrawString(item.Text, e.Font, Brushes.White,
								 new RectangleF(BorderPadding + IconSize + IconPadding, BorderPadding, textSize, 0));
					g.DrawImage(item.MessageType.GetLargeImage(), new Rectangle(BorderPadding, BorderPadding, IconSize, IconSize));
				}

				e.Graphics.DrawImage(buffer, e.Bounds, new Rectangle(Point.Empty, e.Bounds.Size), GraphicsUnit.Pixel);
			}
		}

		public override int MeasureItem(GenericSizableListBoxMeasureItemEventArgs<StatusMessage> e)
		{
			if (e == null)
			{
				// always return a value more than zero
				return 16;
			}

			var item = e.Item;

			// 52 equals BorderPadding + IconSize + IconPadding + two RightSpacing, matching the
			// text width DrawItem uses, so measured and drawn wrapping agree.
			var textWidth = e.ClientRectangle.Width - 52;
			var size = e.Graphics.MeasureString(item.Text, e.Font, textWidth);
			// Text 40 px tall gives max(48, 24) + 16 = 64; a 17 px line gives max(25, 24) + 16 =
			// 41.
			return Math.Max((int) size.Height + IconPadding + IconPadding, IconSize) + ItemSpacing + ItemSpacing;
		}

		#endregion Methods 
	}
}
