/*
 * Draws each row of the combo box itself. A selected row gets a horizontal gradient from a
 * lightened highlight colour to white and any other row a plain white fill, and the focused row
 * gets a dotted outline. On top of that the row's content is drawn. An ImageComboItem shows its
 * image at its own size and then its text, shifted right past the image. Any other entry shows its
 * ToString() text with a small indent.
 */
namespace GarbeNix.UI.Input
{
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Windows.Forms;
    using GarbeNix.UI.Helper;

    /// <summary>Combobox with support for items with images.</summary>
    public class ImageCombo : ComboBox
    {
        private readonly Font _normalFont;
        private ImageList _imageList;

        /// <summary>Constructor.</summary>
        public ImageCombo()
        {
            // Owner-draw fixed makes every row ItemHeight pixels high and sends all row painting
            // through OnDrawItem below.
            DrawMode = DrawMode.OwnerDrawFixed;
            IntegralHeight = false;
            // Images are drawn at their own size, not scaled to fit this row height.
            ItemHeight = 17;

            // Created once and reused for every row's text, so the control's Font property does
            // not affect the drawn rows.
            _normalFont = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point);
        }

        /// <summary> Gets or sets the image list. </summary>
        public ImageList ImageList
        {
            get
            {
                return _imageList;
            }

            set
            {
                _imageList = value;
            }
        }

        /// <summary>Raises the DrawItem event.</summary>
        /// <param name="e">A DrawItemEventArgs that contains the event data.</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Design",
            "CA1062:Validate arguments of public methods",
            MessageId = "0",
            Justification = "DrawItemEventArgs is never null according to R#")]
        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            if ((e.State & DrawItemState.Selected) > 0)
            {
                // LinearGradientBrush throws for a rectangle of zero width, so a zero-width row
                // gets no selection fill.
                if (e.Bounds.Width > 0)
                {
                    using (Brush gradientBrush = new LinearGradientBrush(
                        e.Bounds, ColorHelper.Lighten(SystemColors.Highlight, 64), Color.White, LinearGradientMode.Horizontal))
                    {
                        e.Graphics.FillRectangle(gradientBrush, e.Bounds);
                    }
                }
            }
            else
            {
                using (var brush = new SolidBrush(Color.White))
                {
                    e.Graphics.FillRectangle(brush, e.Bounds);
                }
            }

            if ((e.State & DrawItemState.Focus) > 0)
            {
                using (var p = new Pen(Brushes.Black, 1))
                {
                    p.DashStyle = DashStyle.Dot;

                    // One pixel is taken off the width and height because a 1-pixel pen also
                    // covers the right and bottom edge pixels, which would otherwise fall outside
                    // the row.
                    e.Graphics.DrawRectangle(p, e.Bounds.Left, e.Bounds.Top, e.Bounds.Width - 1, e.Bounds.Height - 1);
                }
            }

            Rectangle textBounds = e.Bounds;
            // An index of -1 is passed when there is no item to draw, for example with nothing
            // selected, and then only the background and focus outline are painted.
            if (e.Index >= 0 && e.Index < Items.Count)
            {
                var item = Items[e.Index] as ImageComboItem;
                if (item != null)
                {
                    ImageComboItem i = item;

                    if (i.Image != null)
                    {
                        // The image sits 3 px in from the left and is top-aligned in the row. When
                        // the control is disabled, the helper's generated variant is drawn
                        // instead.
                        e.Graphics.DrawImage(
                            Enabled ? i.Image : ImageHelper.GenerateDisabledImage(i.Image),
                            textBounds.Left + 3,
                            textBounds.Top,
                            i.Image.Width,
                            i.Image.Height);
                        // The text starts 9 px past the image: the 3 px left margin plus a 6 px
                        // gap. For example, a 16 px image in a 200 px row starting at x=0 puts the
                        // text at x=25 with width 175.
                        textBounds = new Rectangle(
                            textBounds.Left + i.Image.Width + 9,
                            textBounds.Top,
                            textBounds.Width - (i.Image.Width + 9),
                            textBounds.Height);
                    }

                    // NoPrefix keeps '&' characters literal, WordEllipsis trims text that is too
                    // long, and the transparent back colour leaves the fill painted above visible.
                    TextRenderer.DrawText(e.Graphics, i.Text, _normalFont, textBounds, ColorTranslator.FromHtml("#4C4C4C"), Color.Transparent, TextFormatFlags.NoPrefix | TextFormatFlags.WordEllipsis | TextFormatFlags.NoPadding);
                }
                else
                {
                    // Plain entries get the same 3 px indent as images, so their text lines up
                    // with where images begin.
                    textBounds = new Rectangle(textBounds.Left + 3, textBounds.Top, textBounds.Width - 3, textBounds.Height);

                    TextRenderer.DrawText(e.Graphics, Items[e.Index].ToString(), _normalFont, textBounds, ColorTranslator.FromHtml("#4C4C4C"), Color.Transparent, TextFormatFlags.NoPrefix | TextFormatFlags.WordEllipsis | TextFormatFlags.NoPadding);
                }
            }

            // Called last so that DrawItem subscribers can draw over the row already painted here.
            base.OnDrawItem(e);
        }
    }
}
