/*
 * Renders list items that show up to two images followed by wrapped text. DrawItem paints the
 * background, images, text and a bottom separator into an off-screen bitmap, then copies it onto
 * the list in one call. MeasureItem repeats the same image offset arithmetic and measures the text
 * to give the row height. Both narrow the usable width by the vertical scroll bar width plus 11
 * pixels.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GarbeNix.UI.Events;
using GarbeNix.UI.Helper;

namespace GarbeNix.UI.Lists
{
    [Localizable(false)]
    public class DoubleImageListBoxRenderer<T> : GenericSizableListBoxRenderer<T>
        where T : class, IDoubleImageItem
    {
        /// <summary>
        /// The highlight default comes from the system highlight color through ColorHelper.Lighten.
        /// All three colors can be changed afterwards and are read on each draw.
        /// </summary>
        public DoubleImageListBoxRenderer()
        {
            FontColor = ColorTranslator.FromHtml("#202020");
            SeparatorColor = ColorTranslator.FromHtml("#7A96DF");
            HighlightColor = ColorHelper.Lighten(SystemColors.Highlight, 64);
        }

        public Color FontColor { get; set; }
        public Color HighlightColor { get; set; }
        public Color SeparatorColor { get; set; }

        public override void DrawItem(GenericSizableListBoxDrawItemEventArgs<T> e)
        {
            if (e == null)
            {
                return;
            }

            // Drawing is clipped to a bitmap narrower than the item by the scroll bar width plus
            // 11. The item must be wider than that margin, since Bitmap rejects a width of zero or
            // less.
            using (Bitmap bitmap = new Bitmap(e.Bounds.Width - (SystemInformation.VerticalScrollBarWidth + 11),
                                              e.Bounds.Height, e.Graphics))
            {
                Rectangle bounds;

                using (Graphics graphics = Graphics.FromImage(bitmap))
                {
                    // Selected rows get a horizontal gradient from HighlightColor to the list's
                    // back color; other rows are filled white.
                    if ((e.State & DrawItemState.Selected) > 0)
                    {
                        using (
                            Brush brush =
                                new System.Drawing.Drawing2D.LinearGradientBrush(
                                    new Rectangle(0, 0, e.Bounds.Width - (SystemInformation.VerticalScrollBarWidth + 11),
                                        e.Bounds.Height),
                                    HighlightColor, e.BackColor, System.Drawing.Drawing2D.LinearGradientMode.Horizontal))
                        {
                            graphics.FillRectangle(brush, 0, 0, bitmap.Width, bitmap.Height);
                        }
                    }
                    else
                    {
                        graphics.FillRectangle(Brushes.White, 0, 0, bitmap.Width, bitmap.Height);
                    }

                    // Hot-tracked rows get an extra faint black overlay that fades to transparent,
                    // drawn over either background.
                    if ((e.State & DrawItemState.HotLight) > 0)
                    {
                        using (
                            Brush brush =
                                new System.Drawing.Drawing2D.LinearGradientBrush(
                                    new Rectangle(0, 0, e.Bounds.Width - (SystemInformation.VerticalScrollBarWidth + 11),
                                        e.Bounds.Height),
                                    Color.FromArgb(16, Color.Black), Color.Transparent,
                                    System.Drawing.Drawing2D.LinearGradientMode.Horizontal))
                        {
                            graphics.FillRectangle(brush, 0, 0, bitmap.Width, bitmap.Height);
                        }
                    }

                    IDoubleImageItem item = e.Item;
                    // textLeftEdge starts at a 4-pixel margin and moves past each present image
                    // plus a 4-pixel gap, so two 16-pixel images give 4 + 16 + 4 + 16 + 4 = 44. A
                    // missing image takes no space.
                    int textLeftEdge = 4;

                    if (item.FirstImage != null)
                    {
                        graphics.DrawImage(item.FirstImage, textLeftEdge,
                                           (e.Bounds.Height - item.FirstImage.Height)/2);
                        textLeftEdge += item.FirstImage.Width;
                        textLeftEdge += 4;
                    }

                    if (item.SecondImage != null)
                    {
                        graphics.DrawImage(item.SecondImage, textLeftEdge,
                                           (e.Bounds.Height - item.SecondImage.Height)/2);
                        textLeftEdge += item.SecondImage.Width;
                        textLeftEdge += 4;
                    }

                    SizeF textSize = graphics.MeasureString(e.Item.Text, e.Font, bitmap.Width - textLeftEdge);
                    int textTopEdge = 0;

                    // Text is centred only if it is shorter than the row less 2 pixels. A 24-pixel
                    // row and 13-pixel text give (24 - 2 - 13) / 2 = 4 by integer division; taller
                    // text starts at the top.
                    if (textSize.Height < e.Bounds.Height - 2)
                    {
                        textTopEdge = (e.Bounds.Height - 2 - (int) textSize.Height)/2;
                    }

                    using (Brush brush = new SolidBrush(FontColor))
                    {
                        graphics.DrawString(e.Item.Text, e.Font, brush,
                                            new Rectangle(textLeftEdge, textTopEdge, bitmap.Width - textLeftEdge,
                                                          e.Bounds.Height - textTopEdge));
                    }

                    // Separator
                    bounds = e.Bounds;
                    using (
                        Brush brush =
                            new System.Drawing.Drawing2D.LinearGradientBrush(
                                new Rectangle(0, 0, e.Bounds.Width - (SystemInformation.VerticalScrollBarWidth + 11),
                                    bounds.Height),
                                SeparatorColor, e.BackColor, System.Drawing.Drawing2D.LinearGradientMode.Horizontal))
                    {
                        // At y = Height - 1, the bitmap's bottom edge cuts the 2-pixel separator
                        // down to one row.
                        graphics.FillRectangle(brush, 0, e.Bounds.Height - 1, bitmap.Width, 2);
                    }
                }

                e.Graphics.DrawImage(bitmap, new Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, e.Bounds.Height),
                                     new Rectangle(0, 0, e.Bounds.Width, e.Bounds.Height), GraphicsUnit.Pixel);
            }
        }

        /// <summary>
        /// A null argument yields 16; otherwise the text is measured in the width left after the
        /// images.
        /// </summary>
        public override int MeasureItem(GenericSizableListBoxMeasureItemEventArgs<T> e)
        {
            if (e == null)
            {
                return 16;
            }

            IDoubleImageItem item = e.Item;
            int textLeftEdge = 4;

            if (item.FirstImage != null)
            {
                textLeftEdge += item.FirstImage.Width;
                textLeftEdge += 4;
            }

            if (item.SecondImage != null)
            {
                textLeftEdge += item.SecondImage.Width;
                textLeftEdge += 4;
            }

            // The text is measured against the same bitmap width DrawItem wraps within, minus the
            // icon offset.
            SizeF textSize = e.Graphics.MeasureString(item.Text, e.Font,
                e.ClientRectangle.Width - (SystemInformation.VerticalScrollBarWidth + 11) - textLeftEdge);

            // Rows are at least 24 pixels high; taller text adds 8 pixels of padding, so 13-pixel
            // text yields 24 and 30-pixel text yields 38.
            if (textSize.Height < 24)
            {
                return 24;
            }

            return (int) textSize.Height + 8;
        }
    }
}
