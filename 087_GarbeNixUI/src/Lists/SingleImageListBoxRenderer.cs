/*
 * Draws and sizes rows whose items expose an Image and a Title. DrawItem composes each row in an
 * offscreen bitmap: a selection gradient or white fill, a faint hover overlay, the image, the
 * vertically centred title and a gradient separator along the bottom. It then copies the bitmap
 * onto the target in one call. MeasureItem returns the larger of the wrapped title height and the
 * image height plus 8, using the same image-plus-8 horizontal margin that DrawItem leaves for the
 * text.
 */
namespace GarbeNix.UI.Lists
{
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using GarbeNix.UI.Events;
    using GarbeNix.UI.Helper;

    /// <summary> Renders and measures the items in the list box.</summary>
    [Localizable(false)]
    public class SingleImageListBoxRenderer<T> : GenericSizableListBoxRenderer<T>
        where T : class, IImageItem
    {
        private readonly Color _fontColor = ColorTranslator.FromHtml("#202020");
        /// <summary>
        /// Start colour of the selection gradient, which fades to the row's back colour.
        /// </summary>
        private readonly Color _highlightColor = ColorHelper.Lighten(SystemColors.Highlight, 64);
        private readonly Color _separatorColor = ColorTranslator.FromHtml("#7A96DF");

        /// <summary>Constructor.</summary>
        public SingleImageListBoxRenderer()
        {
        }

        /// <summary> Draw the item.</summary>
        /// <param name="e">The <see cref="GenericSizableListBoxDrawItemEventArgs{T}" /> instance containing the event data.</param>
        public override void DrawItem(GenericSizableListBoxDrawItemEventArgs<T> e)
        {
            // A null argument draws nothing rather than throwing.
            if (e == null)
            {
                return;
            }

            // The brush rectangles start at the origin because they paint into the row bitmap,
            // whose coordinates begin at 0,0 rather than at e.Bounds.
            using (Brush gradientBrush = new LinearGradientBrush(
                new Rectangle(0, 0, e.Bounds.Width, e.Bounds.Height),
                this._highlightColor,
                e.BackColor,
                LinearGradientMode.Horizontal))
            using (Brush separatorBrush = new LinearGradientBrush(
                new Rectangle(0, 0, e.Bounds.Width, e.Bounds.Height),
                this._separatorColor,
                e.BackColor,
                LinearGradientMode.Horizontal))
            using (Brush hoverBrush = new LinearGradientBrush(
                new Rectangle(0, 0, e.Bounds.Width, e.Bounds.Height),
                Color.FromArgb(16, Color.Black),
                Color.Transparent,
                LinearGradientMode.Horizontal))
            using (var fontBrush = new SolidBrush(this._fontColor))
            using (var bmp = new Bitmap(e.Bounds.Width, e.Bounds.Height, e.Graphics))
            using (Graphics g = Graphics.FromImage(bmp))
            {
                // Background
                g.FillRectangle(
                    (e.State & GenericSizableListBoxDrawItemState.IsSelected) > 0
                        ? gradientBrush
                        : Brushes.White,
                    0,
                    0,
                    bmp.Width,
                    bmp.Height);

                // Hovered
                if ((e.State & GenericSizableListBoxDrawItemState.IsHovered) > 0)
                {
                    // The overlay fades from 16-alpha black to transparent over whatever
                    // background was painted, so a selected row that is also hovered is darkened
                    // slightly too.
                    g.FillRectangle(hoverBrush, 0, 0, bmp.Width, bmp.Height);
                }

                // Item
                T item = e.Item;

                // Left margin before the image, or before the text when there is no image.
                int left = 4;
                if (item.Image != null)
                {
                    int imageHeight = item.Image.Height;
                    int imageWidth = item.Image.Width;
                    // Centres the image vertically. For example, a 32 px image in a 48 px row gets
                    // top 8.
                    int imageTop = (e.Bounds.Height - imageHeight) / 2;
                    // The text starts 4 px after the image, so a 32 px image puts it at 4 + 32 + 4
                    // = 40.
                    left += imageWidth + 4;
                    g.DrawImage(item.Image, 4, imageTop, imageWidth, imageHeight);
                }

                int textWidth = bmp.Width - left;
                // Measured with the width limit, so a long title wraps and its full multi-line
                // height is returned.
                SizeF textSize = e.Graphics.MeasureString(item.Title, e.Font, textWidth);
                int textTop = 4;
                var textHeight = (int)textSize.Height;
                // The bottom 2 px are left for the separator. A title that fits is centred in the
                // remaining height; a taller one stays at top 4. For example, a 15 px title in a
                // 48 px row gets top (46 - 15) / 2 = 15.
                if (textHeight < e.Bounds.Height - 2)
                {
                    textTop = ((e.Bounds.Height - 2) - textHeight) / 2;
                }

                g.DrawString(item.Title, e.Font, fontBrush, new Rectangle(left, textTop, textWidth, (int)textSize.Height));

                // Separator
                g.FillRectangle(
                    separatorBrush, 0, e.Bounds.Height - 1, bmp.Width, 2);

                // Copies the finished bitmap one-to-one onto the row's position on the target
                // surface.
                e.Graphics.DrawImage(
                    bmp,
                    new Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, e.Bounds.Height),
                    new Rectangle(0, 0, e.Bounds.Width, e.Bounds.Height),
                    GraphicsUnit.Pixel);
            }
        }

        /// <summary>Determines the height of an item.</summary>
        /// <param name="e">The <see cref="GenericSizableListBoxMeasureItemEventArgs{T}"/> instance containing the event data.</param>
        /// <returns>The height of the item.</returns>
        public override int MeasureItem(GenericSizableListBoxMeasureItemEventArgs<T> e)
        {
            if (e == null)
            {
                // A null argument yields a default height of 16.
                return 16;
            }

            T item = e.Item;
            // Leaves the same margins DrawItem uses: 4 px on each side of the image, or 8 px in
            // total when there is no image.
            int width = e.ClientRectangle.Width - ((item.Image != null) ? (item.Image.Width + 8) : 8);

            SizeF titleSize = e.Graphics.MeasureString(item.Title, e.Font, width);

            // For example, a 20 px title beside a 32 px image gives max(20, 40) = 40. Without an
            // image, only the title height counts.
            return System.Math.Max((int)titleSize.Height, item.Image != null ? item.Image.Height + 8 : 0);
        }
    }
}
