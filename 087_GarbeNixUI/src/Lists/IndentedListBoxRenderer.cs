/*
 * Renders and measures list items made of an optional bold title above a dark gray message,
 * shifted right 24 pixels per indent level, with an arrow image before indented items. DrawItem
 * lays the text out in a white, anti-aliased off-screen bitmap and copies it onto the list.
 * MeasureItem repeats the width arithmetic to return the height the drawing needs.
 */
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using GarbeNix.UI.Events;
using GarbeNix.UI.Panels;

namespace GarbeNix.UI.Lists
{
    [Localizable(false)]
    public class IndentedListBoxRenderer : GenericSizableListBoxRenderer<IIndentedItem>
    {
        private const int IndentPixels = 24;
        private const int ItemSpacing = 2;
        private const int InterTextPadding = 4;
        private const int BorderPadding = 4;
        private const int RightSpacing = 8;

        public IndentedListBoxRenderer()
        {
        }

        public override void DrawItem(GenericSizableListBoxDrawItemEventArgs<IIndentedItem> e)
        {
            if (e == null)
            {
                return;
            }

            int width = e.Bounds.Width;
            using (Bitmap bitmap = new Bitmap(width, e.Bounds.Height, e.Graphics))
            {
                using (Graphics graphics = Graphics.FromImage(bitmap))
                {
                    // The wrapping width drops RightSpacing, BorderPadding on both sides and the
                    // indent, so a 300-pixel row at level 1 leaves 300 - 8 - 8 - 24 = 260.
                    width -= RightSpacing;
                    graphics.SmoothingMode = SmoothingMode.AntiAlias;
                    graphics.TextRenderingHint = TextRenderingHint.AntiAlias;
                    graphics.FillRectangle(Brushes.White, 0, 0, bitmap.Width, bitmap.Height);
                    IIndentedItem item = e.Item;
                    int maxWidth = width - (BorderPadding*2);
                    int indentOffset = item.IndentLevel*IndentPixels;
                    maxWidth -= indentOffset;
                    int yAdjustment = 0;
                    int xOffset = BorderPadding + indentOffset;

                    if (!string.IsNullOrEmpty(item.Title))
                    {
                        using (Font font = new Font(e.Font, FontStyle.Bold))
                        {
                            // A layout height of 0 leaves the text unbounded vertically, so the
                            // title wraps to as many lines as it needs.
                            SizeF titleSize = e.Graphics.MeasureString(item.Title, font, maxWidth);
                            graphics.DrawString(item.Title, font, Brushes.Black,
                                                new RectangleF(xOffset, BorderPadding, maxWidth, 0));
                            // The message then starts below the title; without a title it starts
                            // at BorderPadding.
                            yAdjustment += (int) titleSize.Height + BorderPadding;
                        }
                    }

                    using (Brush brush = new SolidBrush(Color.FromArgb(64, 64, 64)))
                    {
                        graphics.DrawString(item.Message, e.Font, brush,
                                            new RectangleF(xOffset, BorderPadding + yAdjustment, maxWidth, 0));
                    }

                    // The arrow sits 2 pixels left of where the indented text begins.
                    if (item.IndentLevel > 0)
                    {
                        Bitmap arrow = Properties.Resources.IndentArrow;
                        graphics.DrawImage(arrow,
                                           new Rectangle(xOffset - (arrow.Width + 2), BorderPadding + 1, arrow.Width,
                                                         arrow.Height));
                    }

                    e.Graphics.DrawImage(bitmap, e.Bounds, new Rectangle(Point.Empty, e.Bounds.Size),
                                         GraphicsUnit.Pixel);
                }
            }
        }

        /// <summary>
        /// A null argument yields 16. Height is the title plus InterTextPadding when a title
        /// exists, plus the message, both border paddings and ItemSpacing, so a 15-pixel title and
        /// a 30-pixel message give 15 + 4 + 30 + 8 + 2 = 59.
        /// </summary>
        public override int MeasureItem(GenericSizableListBoxMeasureItemEventArgs<IIndentedItem> e)
        {
            if (e == null)
            {
                return 16;
            }

            IIndentedItem item = e.Item;
            // Uses the same formula as DrawItem, but starts from ClientRectangle rather than the
            // item bounds.
            int maxWidth = e.ClientRectangle.Width - ((BorderPadding*2) + RightSpacing);
            maxWidth -= item.IndentLevel*IndentPixels;
            int totalHeight = 0;

            if (!string.IsNullOrEmpty(item.Title))
            {
                using (Font titleFont = new Font(e.Font, FontStyle.Bold))
                {
                    SizeF titleSize = e.Graphics.MeasureString(item.Title, titleFont, maxWidth);
                    totalHeight += (int) titleSize.Height + InterTextPadding;
                }
            }

            SizeF messageSize = e.Graphics.MeasureString(item.Message, e.Font, maxWidth);
            totalHeight += (int) messageSize.Height;
            return totalHeight + (BorderPadding*2) + ItemSpacing;
        }
    }
}
