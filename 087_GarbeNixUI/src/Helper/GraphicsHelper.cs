namespace GarbeNix.UI.Helper
{
    using System;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Windows.Forms;

    /// <summary>
    /// Helper class for graphics functions.
    /// </summary>
    public static class GraphicsHelper
    {
        /// <summary>
        /// Coefficient for calculating the luminescence of blue.
        /// </summary>
        public const float LuminanceB = .082F;

        /// <summary>
        /// Coefficient for calculating the luminescence of green.
        /// </summary>
        public const float LuminanceG = .6094F;

        /// <summary>
        /// Coefficient for calculating the luminescence of red.
        /// </summary>
        public const float LuminanceR = .3086F;

        /// <summary>
        /// The standard angular sweep for the corners in a rounded rectangle.
        /// </summary>
        private const float SweepAngle = 90F;

        /// <summary>
        /// Fills a rectangle with a double gradient.
        /// </summary>
        /// <param name="graphics">The graphics being drawn on.</param>
        /// <param name="beginColor">The color to start the first gradient with.</param>
        /// <param name="middleColor">The color at which the first and second gradients intersect.</param>
        /// <param name="endColor">The color to end the second gradient with.</param>
        /// <param name="bounds">The rectangle to fill.</param>
        /// <param name="firstGradientWidth">The width (in pixels) of the first gradient.</param>
        /// <param name="secondGradientWidth">The width (in pixels) of the second gradient.</param>
        /// <param name="mode">The direction of the gradient.</param>
        /// <param name="flipHorizontal">if set to <c>true</c>, then flip the gradients horizontally.</param>
        /// <exception cref="System.ArgumentNullException">$graphics</exception>
        /// <exception cref="System.ArgumentNullException">$graphics</exception>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "firstGradientWidth+1", Justification = "Overflow hugely unlikely here.")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "secondGradientWidth+1", Justification = "Overflow hugely unlikely here.")]
        public static void FillWithDoubleGradient(
            this Graphics graphics,
            Color beginColor,
            Color middleColor,
            Color endColor,
            Rectangle bounds,
            int firstGradientWidth,
            int secondGradientWidth,
            LinearGradientMode mode,
            bool flipHorizontal)
        {
            // A null graphics fails here before any brush is created, so nothing needs disposing.
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }
            // A zero-width or zero-height rectangle cannot seed a LinearGradientBrush, so an empty
            // area draws nothing.
            if (bounds.Width == 0 || bounds.Height == 0)
            {
                return;
            }
            var secondRect = bounds;
            var firstRect = bounds;
            bool hasMiddle;
            if (mode == LinearGradientMode.Horizontal)
            {
                if (flipHorizontal)
                {
                    var swap = endColor;
                    endColor = beginColor;
                    beginColor = swap;
                }

                // Each gradient band is one pixel wider than asked, so the band overlaps the solid
                // middle and no seam shows between them.
                firstRect.Width = firstGradientWidth + 1;
                secondRect.Width = secondGradientWidth + 1;
                // The second band is anchored to the far edge. For bounds X=0, Width=100 and a
                // second width of 20, it starts at X=79 and is 21 wide.
                secondRect.X = bounds.Right - secondRect.Width;
                // The middle exists only when the bounds are wider than both bands together. For
                // 100 wide with bands of 30 and 20 there are 50 pixels of middle colour; at 50 or
                // less one full gradient is used instead.
                hasMiddle = bounds.Width > firstGradientWidth + secondGradientWidth;
            }
            else
            {
                // As in the horizontal branch, each band is one pixel taller than asked, so
                // vertical and horizontal fills match at the start edge.
                firstRect.Height = firstGradientWidth + 1;
                secondRect.Height = secondGradientWidth + 1;
                secondRect.Y = bounds.Bottom - secondRect.Height;
                // The same rule as horizontal, measured on height.
                hasMiddle = bounds.Height > firstGradientWidth + secondGradientWidth;
            }
            // The solid middle colour is painted over all of the bounds first, and both bands are
            // then drawn over its ends. Reversing this order would hide the gradients.
            if (hasMiddle)
            {
                using (Brush middleBrush = new SolidBrush(middleColor))
                {
                    graphics.FillRectangle(middleBrush, bounds);
                }
                using (Brush firstBrush = new LinearGradientBrush(firstRect, beginColor, middleColor, mode))
                {
                    graphics.FillRectangle(firstBrush, firstRect);
                }
                // The brush keeps the full secondRect it was built with, so shrinking the
                // rectangle below does not move the gradient; it only trims the first pixel from
                // what is painted.
                using (var secondBrush = new LinearGradientBrush(secondRect, middleColor, endColor, mode))
                {
                    if (mode == LinearGradientMode.Horizontal)
                    {
                        // The shrink skips the overlap pixel, so the second band does not
                        // overwrite the last pixel of the middle colour.
                        secondRect.X++;
                        secondRect.Width--;
                    }
                    else
                    {
                        secondRect.Y++;
                        secondRect.Height--;
                    }
                    graphics.FillRectangle(secondBrush, secondRect);
                    // Returning here keeps the single full-gradient fallback below from painting
                    // over the three-part fill.
                    return;
                }
            }
            // Used when the bands would meet or overlap: one gradient from begin to end, with
            // middleColor ignored.
            using (Brush fullBrush = new LinearGradientBrush(bounds, beginColor, endColor, mode))
            {
                graphics.FillRectangle(fullBrush, bounds);
            }
        }

        /// <summary>
        /// Translates the alignment of the label into a TextFormatFlags.
        /// </summary>
        /// <param name="alignment">The alignment to translate.</param>
        /// <returns>the translation.</returns>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId = "Flags", Justification = "The name of the type being converted to includes the term.")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "ContentAlignment", Justification = "Spelling is correct.")]
        public static TextFormatFlags FormatFlagsFromAlignment(this ContentAlignment alignment)
        {
            // Maps each of the nine ContentAlignment values to TextFormatFlags. Top and Left are
            // the default, so they add no flags.
            switch (alignment)
            {
                case ContentAlignment.BottomCenter:
                    return TextFormatFlags.Bottom | TextFormatFlags.HorizontalCenter;

                case ContentAlignment.BottomLeft:
                    return TextFormatFlags.Bottom;

                case ContentAlignment.BottomRight:
                    return TextFormatFlags.Bottom | TextFormatFlags.Right;

                case ContentAlignment.MiddleCenter:
                    return TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter;

                case ContentAlignment.MiddleLeft:
                    return TextFormatFlags.VerticalCenter;

                case ContentAlignment.MiddleRight:
                    return TextFormatFlags.Right | TextFormatFlags.VerticalCenter;

                case ContentAlignment.TopCenter:
                    return TextFormatFlags.HorizontalCenter;

                case ContentAlignment.TopLeft:
                    return TextFormatFlags.Default;

                case ContentAlignment.TopRight:
                    return TextFormatFlags.Right;
            }
            // Reached only for a value outside the nine named alignments, such as a combined or
            // cast value.
            throw new NotSupportedException("ContentAlignment type not supported.");
        }

        /// <summary>
        /// Determines the os size to display text in the container.
        /// Uses the golden ratio to determine non-square block.
        /// </summary>
        /// <param name="graphics">The graphics to use.</param>
        /// <param name="text">The text to encapsulate.</param>
        /// <param name="font">The font to display the text in.</param>
        /// <param name="padding">The padding to enforce around the text.</param>
        /// <returns>the non-square size needed to display the text.</returns>
        public static Size GetGoldenRatioSize(this IDeviceContext graphics, string text, Font font, Padding padding)
        {
            // The first pass uses no width limit, so it gives the unwrapped size of the text. Only
            // its area is used, as the amount of space the wrapped block must hold.
            var textSize = TextRenderer.MeasureText(graphics, text, font, new Size(0, 0), TextFormatFlags.NoClipping | TextFormatFlags.NoPrefix | TextFormatFlags.WordBreak | TextFormatFlags.NoPadding);
            float area = textSize.Width * textSize.Height;
            // Solves a quadratic for the outer width w. The padded block has height w/1.6, so (w -
            // H)(w/1.6 - V) = area, with H the horizontal padding and V the vertical padding.
            var constantTerm = (padding.Vertical * padding.Horizontal) - area;
            // Multiplying out and scaling by 1.6 gives 0.625w² - (0.625H + V)w + (HV - area) = 0.
            // The linear term is stored negated.
            var linearTerm = ((padding.Horizontal * .625f) + padding.Vertical) * -1f;
            var discriminant = (linearTerm * linearTerm) - (2.5f * constantTerm);
            // The positive root, with a = 0.625: w = (-b + √(b² - 4ac)) / 2a, where 4a = 2.5 and
            // 2a = 1.25. For no padding and an area of 16000, w = √25600 = 160, giving a 160 × 100
            // proposal.
            double width = ((linearTerm * -1f) + Math.Sqrt(discriminant)) / 1.25;
            // Padding is taken back off, so the proposal describes the text area only. The cast to
            // int truncates toward zero.
            var proposedSize = new Size((int)(width - padding.Horizontal), (int)((width / 1.6) - padding.Vertical));
            // The second pass wraps the text to the proposed width. The result can differ from the
            // proposal, since words break at whole positions and may overflow the height.
            return TextRenderer.MeasureText(graphics, text, font, proposedSize, TextFormatFlags.NoClipping | TextFormatFlags.NoPrefix | TextFormatFlags.WordBreak | TextFormatFlags.NoPadding);
        }

        /// <summary>
        /// Draws a rectangle with rounded corners by creating a <see cref="GraphicsPath"/> with rounded
        /// corners, then filling and/or drawing this path.
        /// </summary>
        /// <param name="graphics">Graphics to use for drawing the rectangle.</param>
        /// <param name="rect">Rectangle to draw.</param>
        /// <param name="pen">Border <see cref="Pen"/> to use to draw the border.</param>
        /// <param name="brush">An optional <see cref="Brush"/> to use to fill the rectangle.</param>
        /// <param name="fill">If true, the drawn rectangle will be filled in with the specified brush.</param>
        /// <param name="border">If true, the drawn rectangle will have a border drawn for it.</param>
        /// <exception cref="ArgumentNullException">If <paramref name="graphics"/> is null.</exception>
        public static void RenderRoundedRect(
            this Graphics graphics,
            RectangleF rect,
            Pen pen,
            Brush brush,
            bool fill,
            bool border)
        {
            // The default corner is 20 for rectangles 32 or more high and 10 otherwise.
            // borderFirst is false, so the border is stroked before the fill.
            RenderRoundedRect(graphics, rect, pen, brush, fill, border, rect.Height >= 32 ? 20 : 10, false);
        }

        /// <summary>
        /// Draws a rectangle with rounded corners by creating a <see cref="GraphicsPath"/> with rounded
        /// corners, then filling and/or drawing this path.
        /// </summary>
        /// <param name="graphics">Graphics to use for drawing the rectangle.</param>
        /// <param name="rect">Rectangle to draw.</param>
        /// <param name="pen">Border <see cref="Pen"/> to use to draw the border.</param>
        /// <param name="brush">An optional <see cref="Brush"/> to use to fill the rectangle.</param>
        /// <param name="fill">If true, the drawn rectangle will be filled in with the specified brush.</param>
        /// <param name="border">If true, the drawn rectangle will have a border drawn for it.</param>
        /// <param name="cornerSize">Size of the corners to round.</param>
        /// <exception cref="ArgumentNullException">If <paramref name="graphics"/> is null.</exception>
        public static void RenderRoundedRect(
            this Graphics graphics,
            RectangleF rect,
            Pen pen,
            Brush brush,
            bool fill,
            bool border,
            int cornerSize)
        {
            // Keeps the default order of stroking the border first, then filling.
            RenderRoundedRect(graphics, rect, pen, brush, fill, border, cornerSize, false);
        }

        /// <summary>
        /// Draws a rectangle with rounded corners by creating a <see cref="GraphicsPath"/> with rounded
        /// corners, then filling and/or drawing this path.
        /// </summary>
        /// <param name="graphics">Graphics to use for drawing the rectangle.</param>
        /// <param name="rect">Rectangle to draw.</param>
        /// <param name="pen">Border <see cref="Pen"/> to use to draw the border.</param>
        /// <param name="brush">An optional <see cref="Brush"/> to use to fill the rectangle.</param>
        /// <param name="fill">If true, the drawn rectangle will be filled in with the specified brush.</param>
        /// <param name="border">If true, the drawn rectangle will have a border drawn for it.</param>
        /// <param name="cornerSize">Size of the corners to round.</param>
        /// <param name="borderFirst">Indicates whether the border should be drawn before the rectangle is filled or visa-versa.</param>
        /// <exception cref="ArgumentNullException">If <paramref name="graphics"/> is null.</exception>
        /// <exception cref="ArgumentNullException">If <paramref name="graphics"/> is null.</exception>
        public static void RenderRoundedRect(
            this Graphics graphics,
            RectangleF rect,
            Pen pen,
            Brush brush,
            bool fill,
            bool border,
            float cornerSize,
            bool borderFirst)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }
            // The corner size is capped at half the width, so the two arcs on one side cannot
            // overlap. The height is not checked.
            cornerSize = Math.Min(cornerSize, rect.Width / 2F);
            // A zero or negative size would give AddArc an empty rectangle, so a 1-pixel corner is
            // used instead.
            if (cornerSize <= 0F)
            {
                cornerSize = 1F;
            }
            // The inner path is inset by the pen width, truncated to whole pixels, so most of a
            // stroke on the path stays within rect.
            var padding = pen != null ? new Padding((int)pen.Width) : new Padding(0);
            var inner = rect;

            // Adjust the rectangle.
            inner = RectangleFExtensions.ApplyPadding(inner, padding);
            // Shrinking the right and bottom by the corner size lets the corner boxes sit at
            // inner.Right and inner.Bottom and still end inside the padded area.
            inner = RectangleFExtensions.ApplyPadding(inner, new Padding(0, 0, (int)cornerSize, (int)cornerSize));
            var topLeft = new RectangleF(inner.Left, inner.Top, cornerSize, cornerSize);
            var topRight = new RectangleF(inner.Right, inner.Top, cornerSize, cornerSize);
            var bottomLeft = new RectangleF(inner.Left, inner.Bottom, cornerSize, cornerSize);
            var bottomRight = new RectangleF(inner.Right, inner.Bottom, cornerSize, cornerSize);

            using (var path = new GraphicsPath())
            {
                // Add rounded corners in clockwise
                path.AddArc(topLeft, 180F, SweepAngle);
                // The arcs are added top-left, top-right, bottom-right, then bottom-left.
                // GraphicsPath joins consecutive arcs with straight lines, which form the four
                // edges.
                path.AddArc(topRight, 270F, SweepAngle);
                path.AddArc(bottomRight, 360F, SweepAngle);
                path.AddArc(bottomLeft, SweepAngle, SweepAngle);
                // Closing the figure adds the left edge from the bottom-left arc back to the
                // start.
                path.CloseFigure();
                // Clipping to rect cuts off any part of a wide pen that would spill outside the
                // given bounds. The clip replaces any clip the caller had set, and it is reset,
                // not restored, at the end.
                graphics.SetClip(rect);
                // The flag name reads the other way: when borderFirst is true, the fill is drawn
                // first and the stroke last, so the whole border stays visible on top.
                if (borderFirst)
                {
                    if (fill)
                    {
                        // fill first
                        graphics.FillPath(brush, path);
                    }
                    if (border && pen != null)
                    {
                        // then stroke
                        graphics.DrawPath(pen, path);
                    }
                }
                else
                {
                    // Here the fill is drawn over the inner half of the stroke, so the border
                    // looks thinner.
                    if (border && pen != null)
                    {
                        // stroke first
                        graphics.DrawPath(pen, path);
                    }
                    if (fill)
                    {
                        // then fill
                        graphics.FillPath(brush, path);
                    }
                }
            }
            // ResetClip removes all clipping, including any clip the caller set before the call.
            graphics.ResetClip();
        }

        /// <summary>
        /// Draws a rectangle with rounded corners by creating a <see cref="GraphicsPath"/> with rounded
        /// corners, then filling and/or drawing this path.
        /// </summary>
        /// <param name="graphics">Graphics to use for drawing the rectangle.</param>
        /// <param name="rect">Rectangle to draw.</param>
        /// <param name="pen">Border <see cref="Pen"/> to use to draw the border.</param>
        /// <param name="brush">An optional <see cref="Brush"/> to use to fill the rectangle.</param>
        /// <param name="fill">If true, the drawn rectangle will be filled in with the specified brush.</param>
        /// <param name="border">If true, the drawn rectangle will have a border drawn for it.</param>
        /// <exception cref="ArgumentNullException">If <paramref name="graphics"/> is null.</exception>
        public static void RenderRoundedRect(
            this Graphics graphics,
            Rectangle rect,
            Pen pen,
            Brush brush,
            bool fill,
            bool border)
        {
            // The default corner sizes here are the same as in the RectangleF overload.
            RenderRoundedRect(graphics, rect, pen, brush, fill, border, rect.Height >= 32 ? 20 : 10, false);
        }

        /// <summary>
        /// Draws a rectangle with rounded corners by creating a <see cref="GraphicsPath"/> with rounded
        /// corners, then filling and/or drawing this path.
        /// </summary>
        /// <param name="graphics">Graphics to use for drawing the rectangle.</param>
        /// <param name="rect">Rectangle to draw.</param>
        /// <param name="pen">Border <see cref="Pen"/> to use to draw the border.</param>
        /// <param name="brush">An optional <see cref="Brush"/> to use to fill the rectangle.</param>
        /// <param name="fill">If true, the drawn rectangle will be filled in with the specified brush.</param>
        /// <param name="border">If true, the drawn rectangle will have a border drawn for it.</param>
        /// <param name="cornerSize">Size of the corners to round.</param>
        /// <exception cref="ArgumentNullException">If <paramref name="graphics"/> is null.</exception>
        public static void RenderRoundedRect(
            this Graphics graphics,
            Rectangle rect,
            Pen pen,
            Brush brush,
            bool fill,
            bool border,
            int cornerSize)
        {
            RenderRoundedRect(graphics, rect, pen, brush, fill, border, cornerSize, false);
        }

        /// <summary>
        /// Draws a rectangle with rounded corners by creating a <see cref="GraphicsPath"/> with rounded
        /// corners, then filling and/or drawing this path.
        /// </summary>
        /// <param name="graphics">Graphics to use for drawing the rectangle.</param>
        /// <param name="rect">Rectangle to draw.</param>
        /// <param name="pen">Border <see cref="Pen"/> to use to draw the border.</param>
        /// <param name="brush">An optional <see cref="Brush"/> to use to fill the rectangle.</param>
        /// <param name="fill">If true, the drawn rectangle will be filled in with the specified brush.</param>
        /// <param name="border">If true, the drawn rectangle will have a border drawn for it.</param>
        /// <param name="cornerSize">Size of the corners to round.</param>
        /// <param name="borderFirst">Indicates whether the border should be drawn before the rectangle is filled or visa-versa.</param>
        /// <exception cref="ArgumentNullException">If <paramref name="graphics"/> is null.</exception>
        /// <exception cref="ArgumentNullException">If <paramref name="graphics"/> is null.</exception>
        public static void RenderRoundedRect(
            this Graphics graphics,
            Rectangle rect,
            Pen pen,
            Brush brush,
            bool fill,
            bool border,
            int cornerSize,
            bool borderFirst)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }
            // Integer division: a rectangle 5 wide caps the corner at 2.
            cornerSize = Math.Min(cornerSize, rect.Width / 2);
            if (cornerSize <= 0)
            {
                cornerSize = 1;
            }
            // pen.Width is truncated, so a pen 1.5 wide insets by 1 pixel.
            var padding = pen != null ? new Padding((int)pen.Width) : new Padding(0);
            var inner = rect;

            // Adjust the rectangle.
            inner = RectangleExtensions.ApplyPadding(inner, padding);
            // This inset matches the RectangleF overload, but in whole pixels.
            inner = RectangleExtensions.ApplyPadding(inner, new Padding(0, 0, cornerSize, cornerSize));
            var topLeft = new Rectangle(inner.Left, inner.Top, cornerSize, cornerSize);
            var topRight = new Rectangle(inner.Right, inner.Top, cornerSize, cornerSize);
            var bottomLeft = new Rectangle(inner.Left, inner.Bottom, cornerSize, cornerSize);
            var bottomRight = new Rectangle(inner.Right, inner.Bottom, cornerSize, cornerSize);
            using (var path = new GraphicsPath())
            {
                // Add rounded corners in clockwise
                path.AddArc(topLeft, 180F, SweepAngle);
                path.AddArc(topRight, 270F, SweepAngle);
                path.AddArc(bottomRight, 360F, SweepAngle);
                path.AddArc(bottomLeft, SweepAngle, SweepAngle);
                path.CloseFigure();
                // The clip is reset afterwards with ResetClip, which does not bring back a clip
                // the caller had set.
                graphics.SetClip(rect);
                // As in the RectangleF overload, true means fill first, then stroke.
                if (borderFirst)
                {
                    if (fill)
                    {
                        // fill first
                        graphics.FillPath(brush, path);
                    }
                    if (border && pen != null)
                    {
                        // then stroke
                        graphics.DrawPath(pen, path);
                    }
                }
                else
                {
                    if (border && pen != null)
                    {
                        // stroke first
                        graphics.DrawPath(pen, path);
                    }
                    if (fill)
                    {
                        // then fill
                        graphics.FillPath(brush, path);
                    }
                }
            }
            graphics.ResetClip();
        }
    }
}
