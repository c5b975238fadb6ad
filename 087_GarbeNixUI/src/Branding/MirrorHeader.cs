/*
 * Draws a header into an offscreen bitmap and then copies it to the screen. The bitmap gets a
 * white background, an optional image on the left, the control's text filled as a path, and an
 * icon from WorkbenchIcon.Draw at the right. A vertically flipped copy of the top part is then
 * squeezed into the strip below the text at 40% alpha. A gradient fades that strip toward
 * BackColor, and a two-pixel light-blue line marks its top. Changes to the image, font, text or
 * size all call Invalidate, so the whole header is rebuilt on each paint.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.UI.Helper;

namespace GarbeNix.UI.Branding
{
    public sealed class MirrorHeader : Control
    {
        /// <summary>
        /// Used only for the gap between the right edge of the text layout box and the icon.
        /// </summary>
        const float ImageToTextPadding = 12;
        /// <summary>
        /// Serves as the left margin, the lowest allowed image top, the gap after the image and,
        /// with 4 more pixels, the margin right of the icon.
        /// </summary>
        const float OuterPadding = 12;

        /// <summary>
        /// Backing field for Image; the setter invalidates so the new image shows on the next
        /// paint.
        /// </summary>
        Image image;

        public MirrorHeader()
        {
            DoubleBuffered = true;
        }

        public Image Image
        {
            get { return image; }
            set
            {
                image = value;
                Invalidate();
            }
        }

        protected override void OnFontChanged(EventArgs e)
        {
            Invalidate();
            base.OnFontChanged(e);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "PaintEventArgs is never null according to R#")]
        protected override void OnPaint(PaintEventArgs e)
        {
            // The bitmap is ClientSize in pixels and takes its resolution from the screen
            // Graphics, so the final DrawImage copies it one to one.
            using (var bitmap = new Bitmap(ClientSize.Width, ClientSize.Height, e.Graphics))
            {
                using (var g = Graphics.FromImage(bitmap))
                {
                    g.SmoothingMode = SmoothingMode.HighQuality;
                    g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
                    g.Clear(Color.White);

                    var center = Height / 2.0f;

                    using (var sf = new StringFormat())
                    {
                        sf.Alignment = StringAlignment.Near;
                        sf.LineAlignment = StringAlignment.Near;
                        sf.Trimming = StringTrimming.EllipsisWord;

                        SizeF measured;
                        float textOffsetFromTop;

                        // The text is laid out at the origin only to measure its ink: Top is the
                        // blank space above the glyphs, and Size is the tight box around them.
                        using (var gp = new GraphicsPath())
                        {
                            gp.AddString(Text, Font.FontFamily, (int)Font.Style, Font.SizeInPoints, PointF.Empty, sf);
                            var wholeTextBounds = gp.GetBounds();

                            measured = wholeTextBounds.Size;
                            textOffsetFromTop = wholeTextBounds.Top;
                        }

                        // Centres the ink box rather than the line box. For example, with Height
                        // 60 the centre is 30; with an ink height of 20 and a top offset of 6,
                        // textStartY is 14 and the ink spans 20 to 40.
                        float textStartY = center - (measured.Height / 2 + textOffsetFromTop);

                        float labelOffsetX = OuterPadding;
                        // The ink bottom rounded up, 40 in that example, is where the reflection
                        // strip and the line start.
                        float bottomOfHeader = (float)Math.Ceiling(center + (measured.Height / 2));
                        if (Image != null)
                        {
                            float imageY = center - Image.Height / 2f;
                            // An image taller than the space is pinned to OuterPadding rather than
                            // centred. A 48-pixel image in a 60-pixel header gives 6, which
                            // becomes 12.
                            if (imageY < OuterPadding) imageY = OuterPadding;

                            g.DrawImage(
                                Image,
                                OuterPadding, imageY,
                                Image.Width, Image.Height
                            );

                            labelOffsetX += Image.Width + OuterPadding;
                        }

                        // The icon is 85% of the height. With Height 60 and Width 400, iconSize is
                        // 51 and iconOffset is 400 - 67 = 333.
                        var iconSize = (int)(Height * 0.85f);
                        var iconOffset = Width - (iconSize + OuterPadding + 4); // 4px extra padding

                        using (var textBrush = new SolidBrush(ForeColor))
                        using (var textPath = new GraphicsPath())
                        {
                            // The layout width stops ImageToTextPadding short of the icon: with no
                            // image, 333 - (12 + 12) = 309.
                            textPath.AddString(Text, Font.FontFamily, (int)Font.Style, Font.SizeInPoints, new RectangleF(labelOffsetX, textStartY, iconOffset - (labelOffsetX + ImageToTextPadding), 0), sf);
                            g.FillPath(textBrush, textPath);
                        }

                        var relativeSize = new SizeF(iconSize, iconSize);
                        // With Height 60 this is -9, so the icon starts above the top edge and its
                        // top is clipped.
                        var relativeLocation = new PointF(iconOffset, (int)(Height * -0.15f));
                        // Paint the workbench icon
                        WorkbenchIcon.Draw(g, relativeSize, relativeLocation, 255, null);

                        using (Image flipped = new Bitmap(bitmap))
                        {
                            // Rotate180FlipX is the same as a pure vertical flip: each row y moves
                            // to row Height - 1 - y.
                            flipped.RotateFlip(RotateFlipType.Rotate180FlipX);

                            var headerGradientRect = new RectangleF(0, bottomOfHeader, Width, Height - bottomOfHeader);
                            // Clears everything below the text before the reflection, so the icon
                            // and any image are not left showing there.
                            g.FillRectangle(Brushes.White, headerGradientRect);

                            using (var reflectionImageAttributes = new ImageAttributes())
                            {
                                // Matrix33 scales alpha, so the reflection is drawn at 40%
                                // opacity.
                                var colorMatrix = new ColorMatrix { Matrix33 = 0.4f };
                                reflectionImageAttributes.SetColorMatrix(colorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);

                                // The source rows, from Height - bottomOfHeader downward in the
                                // flipped copy, are the original rows above bottomOfHeader upside
                                // down. They are squeezed into the strip 2 pixels below the line:
                                // in the example, 40 rows into 18.
                                g.DrawImage(
                                    flipped,
                                    new Rectangle(0, (int)headerGradientRect.Top + 2, flipped.Width, (int)headerGradientRect.Height - 2),
                                    0, Height - bottomOfHeader, flipped.Width, bottomOfHeader,
                                    GraphicsUnit.Pixel, reflectionImageAttributes
                                );
                            }

                            // Drawn over the reflection, going from the MergeToArgb colour at the
                            // top to solid BackColor at the bottom, so the reflection fades
                            // downward.
                            using (var textFadeBrush = new LinearGradientBrush(headerGradientRect, ColorHelper.MergeToArgb(Color.Transparent, BackColor, 64), BackColor, LinearGradientMode.Vertical))
                            {
                                g.FillRectangle(textFadeBrush, headerGradientRect);
                            }
                        }

                        // The line is drawn last so it lies on top of both the reflection and the
                        // fade; the reflection's 2-pixel offset leaves room for it.
                        var drawingLineRect = new RectangleF(0, bottomOfHeader, Width, 2);

                        using (Brush drawingLineBrush = new LinearGradientBrush(drawingLineRect, Color.LightBlue, Color.Transparent, LinearGradientMode.Horizontal))
                        {
                            g.FillRectangle(drawingLineBrush, drawingLineRect);
                        }
                    }

                    e.Graphics.DrawImage(bitmap, ClientRectangle, ClientRectangle, GraphicsUnit.Pixel);
                }
            }

            // Raised after the bitmap is on screen, so Paint handlers draw over the header.
            base.OnPaint(e);
        }

        protected override void OnPaintBackground(PaintEventArgs pevent)
        {
            // We want to turn off background painting, since we always paint it in OnPaint
            // this simply blocks the default control background paint
        }

        /// <summary>
        /// The layout depends on both Width and Height, so any resize needs a full repaint.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            Invalidate();
            base.OnResize(e);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            Invalidate();
            base.OnTextChanged(e);
        }
    }
}
