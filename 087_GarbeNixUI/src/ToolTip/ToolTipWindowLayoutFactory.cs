/*
 * Computes the geometry of a tooltip window. It measures the content, then sizes the window to
 * include a pointer triangle (the anchor). It picks the side for the pointer from the free screen
 * space, places the window so the pointer tip touches the target, and builds rounded-corner paths
 * that include the pointer. CreateLayout is the only public entry. It runs the private helpers in
 * a fixed order: padding, text size (optionally reflowed by a markup label), window size, anchor
 * resolution, display point, external padding, corner squares, then the main and outline paths.
 */
using System;
using System.Drawing;
using System.Resources;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Diagnostics.CodeAnalysis;
using SWF = System.Windows.Forms;
using ActiproSoftware.MarkupLabel;
using GarbeNix.UI.Helper;

namespace GarbeNix.UI.ToolTip
{
    internal static class ToolTipWindowLayoutFactory
    {
        #region Constants

        /// <summary>
        /// Depth of the strip reserved for the pointer on its side, and the side length of each
        /// corner square the rounded arcs are drawn in.
        /// </summary>
        private const int AnchorSize = 10;
        /// <summary>
        /// Padding around the content and the half-width of the pointer's base; it is also the
        /// inset of the image from the body's corner.
        /// </summary>
        private const int CornerSize = 10;
        /// <summary>
        /// Distance along the edge from the window's start to the pointer tip in the Offset anchor
        /// variants.
        /// </summary>
        private const int OffsetDistance = 30;

        #endregion

        #region GetInternalPadding

        /// <summary>
        /// With no image every side gets CornerSize. With an image the left side also holds the
        /// image and a gap on each side of it: for a 32-pixel-wide image, left = 10*2 + 32 = 52,
        /// and the image itself sits at CornerSize (see ImageLocation in CreateLayout).
        /// </summary>
        private static Padding GetInternalPadding(Image contentImage)
        {
            if (contentImage == null) return new Padding(CornerSize);
            return new Padding(CornerSize*2 + contentImage.Width, CornerSize, CornerSize, CornerSize);
        }

        #endregion

        #region GetTextSize

        [SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "GarbeNix.UI.Helper.GraphicsHelper.GetGoldenRatioSize(System.Drawing.IDeviceContext,System.String,System.Drawing.Font,System.Windows.Forms.Padding)", Justification = "Passed in as replacement character in invariant language.")]
        private static Size GetTextSize(string content, bool noLineBreak, IDeviceContext g, Font f, Padding internalPadding)
        {
            string text = content;
            // Replacing each space with a non-space character removes the spaces as break points
            // before measuring; only the measured size is returned, not the changed text.
            if (noLineBreak) text = content.Replace(" ", "¬");
            return GraphicsHelper.GetGoldenRatioSize(g, text, f, internalPadding);
        }

        #endregion

        #region GetWindowSize

        private static Size GetWindowSize(Size textSize, Padding internalPadding, ToolTipWindowAnchorType anchorType, Image contentImage)
        {
            // Example: text 100x40, no image, padding 10 all round gives width 120 and height
            // max(40, 0) + 20 = 60. A taller image raises the height to the image's height plus
            // padding.
            int width = textSize.Width + internalPadding.Horizontal;
            int imageHeight = (contentImage == null) ? 0 : contentImage.Height;
            int height = Math.Max(textSize.Height, imageHeight) + internalPadding.Vertical;

            // Uses the requested anchor type, not the resolved one. Both left/right types widen
            // the window by AnchorSize; every other type, including unknown values, makes it
            // taller, so the 120x60 example becomes 120x70.
            if ((anchorType == ToolTipWindowAnchorType.LeftRightCentered) || (anchorType == ToolTipWindowAnchorType.LeftRightOffset)) width += AnchorSize;
            else height += AnchorSize;

            return new Size(width, height);
        }

        #endregion

        #region CreateLayout

        public static ToolTipWindowLayout CreateLayout(Graphics g, Font f, ToolTipRequest parameters, MarkupLabel markupLabel)
        {
            // Padding is computed first because the text measurement and the text rectangle below
            // both depend on it.
            Padding internalPadding = GetInternalPadding(parameters.ContentImage);
            Size textSize = GetTextSize(parameters.Content, parameters.DisableWordWrap, g, f, internalPadding);
            // For markup, the plain-text measurement only sets MaxWidth. The label's own preferred
            // size then replaces textSize, and the label is arranged at that size. Text and
            // MaxWidth must be set before GetPreferredSize is called.
            if (parameters.IsMarkup)
            {
                markupLabel.Text = parameters.Content;
                markupLabel.MaxWidth = textSize.Width;
                textSize = markupLabel.GetPreferredSize();
                markupLabel.Arrange(new Rectangle(Point.Empty, textSize));
                markupLabel.UpdateLayout();
            }

            Size windowSize = GetWindowSize(textSize, internalPadding, parameters.AnchorType, parameters.ContentImage);
            // Resolution uses the full window size, pointer strip included, so the fit test covers
            // the whole window.
            ToolTipWindowResolvedAnchorType resolvedAnchorType = ResolveAnchorType(windowSize, parameters.TargettedRectangle, parameters.AnchorType);

            Point displayPoint = GetDisplayPoint(windowSize, parameters.TargettedRectangle, resolvedAnchorType);
            Padding externalPadding = GetExternalPadding(resolvedAnchorType);

            // Each corner square is inset by the external padding, so the arcs bound the body and
            // leave the pointer strip free. Example, 120x70 window with a bottom pointer (bottom
            // padding 10): TL (0,0), TR (110,0), BL (0,50), BR (110,50).
            int anchorLeft = externalPadding.Left;
            int anchorTop = externalPadding.Top;
            int anchorRight = windowSize.Width - AnchorSize - externalPadding.Right;
            int anchorBottom = windowSize.Height - AnchorSize - externalPadding.Bottom;
            var anchorTL = new Rectangle(anchorLeft, anchorTop, AnchorSize, AnchorSize);
            var anchorTR = new Rectangle(anchorRight, anchorTop, AnchorSize, AnchorSize);
            var anchorBL = new Rectangle(anchorLeft, anchorBottom, AnchorSize, AnchorSize);
            var anchorBR = new Rectangle(anchorRight, anchorBottom, AnchorSize, AnchorSize);

            GraphicsPath mainPath = GetMainGraphicsPath(anchorTL, anchorTR, anchorBR, anchorBL, windowSize, resolvedAnchorType);
            // The outline is built from the same corner squares, but with its right and bottom
            // edges pulled in by one pixel.
            GraphicsPath outlinePath = GetOutlineGraphicsPath(anchorTL, anchorTR, anchorBR, anchorBL, windowSize, resolvedAnchorType);
            // DisplayRectangle is in screen coordinates. The other rectangles and points are
            // relative to the window: the text and image are offset by the internal padding plus
            // the pointer strip.
            return new ToolTipWindowLayout(
                new Rectangle(displayPoint, windowSize),
                new Rectangle(internalPadding.Left + externalPadding.Left, internalPadding.Top + externalPadding.Top, textSize.Width, textSize.Height),
                new Rectangle(externalPadding.Left, externalPadding.Top, windowSize.Width - externalPadding.Left, windowSize.Height - externalPadding.Top),
                new Point(externalPadding.Left + CornerSize, externalPadding.Top + CornerSize),
                mainPath,
                outlinePath
            );
        }

        #endregion

        #region GetOutlineGraphicsPath

        private static GraphicsPath GetOutlineGraphicsPath(Rectangle tl, Rectangle tr, Rectangle br, Rectangle bl, Size windowSize, ToolTipWindowResolvedAnchorType resolvedAnchorType)
        {
            // The right-hand squares move left by one pixel and the bottom squares move up by one
            // pixel, and the edge extent shrinks to match. The original windowSize is passed as
            // fullWindowSize, so a centred pointer tip stays in the same place as in the main
            // path.
            Rectangle outlineTl = new Rectangle(tl.Left, tl.Top, tl.Width, tl.Height);
            Rectangle outlineTr = new Rectangle(tr.Left - 1, tr.Top, tr.Width, tr.Height);
            Rectangle outlineBr = new Rectangle(br.Left - 1, br.Top - 1, br.Width, br.Height);
            Rectangle outlineBl = new Rectangle(bl.Left, bl.Top - 1, bl.Width, bl.Height);
            Size outlineWindowSize = new Size(windowSize.Width - 1, windowSize.Height - 1);

            return GetMainGraphicsPath(outlineTl, outlineTr, outlineBr, outlineBl, outlineWindowSize, windowSize, resolvedAnchorType);
        }

        #endregion

        #region GetMainGraphicsPath

        private static GraphicsPath GetMainGraphicsPath(Rectangle tl, Rectangle tr, Rectangle br, Rectangle bl, Size windowSize, ToolTipWindowResolvedAnchorType resolvedAnchorType)
        {
            // For the fill path, the drawn extent and the size used to centre the pointer are the
            // same.
            return GetMainGraphicsPath(tl, tr, br, bl, windowSize, windowSize, resolvedAnchorType);
        }

        /// <summary>
        /// windowSize bounds the edges and the pointer lines; fullWindowSize is used only to place
        /// a centred pointer. Each arc starts at the given angle and sweeps 90 degrees clockwise:
        /// TL from 180, TR from 270, BR from 360, BL from 90, tracing the body clockwise.
        /// GraphicsPath joins consecutive segments with straight lines, so the pointer's two lines
        /// are placed between the arcs of the side they belong to.
        /// </summary>
        private static GraphicsPath GetMainGraphicsPath(Rectangle tl, Rectangle tr, Rectangle br, Rectangle bl, Size windowSize, Size fullWindowSize, ToolTipWindowResolvedAnchorType resolvedAnchorType)
        {
            var retval = new GraphicsPath();
            try
            {
                switch (resolvedAnchorType)
                {
                    // Unknown resolved types are drawn with a bottom pointer, matching the
                    // fallbacks in GetExternalPadding, GetAlignmentPoint and GetDisplayPoint.
                    default:
                    case ToolTipWindowResolvedAnchorType.BottomCentered:
                    case ToolTipWindowResolvedAnchorType.BottomOffset:
                        {
                            // Example, width 120: centred puts the tip at x=60, with the base
                            // running from x=70 to x=50 at Height - CornerSize; Offset puts the
                            // tip at x=30. The lines run right to left because the path travels
                            // clockwise along the bottom.
                            int anchorOffsetX = resolvedAnchorType == ToolTipWindowResolvedAnchorType.BottomCentered ? fullWindowSize.Width / 2 : OffsetDistance;
                            retval.AddArc(tl, 180, 90);
                            retval.AddArc(tr, 270, 90);
                            retval.AddArc(br, 360, 90);
                            retval.AddLine(anchorOffsetX + AnchorSize, windowSize.Height - CornerSize, anchorOffsetX, windowSize.Height);
                            retval.AddLine(anchorOffsetX, windowSize.Height, anchorOffsetX - AnchorSize, windowSize.Height - CornerSize);
                            retval.AddArc(bl, 90, 90);
                        }
                        break;
                    case ToolTipWindowResolvedAnchorType.TopCentered:
                    case ToolTipWindowResolvedAnchorType.TopOffset:
                        {
                            // The top pointer sits between the TL and TR arcs, drawn left to right
                            // with its tip at y=0, at the top of the strip reserved by the
                            // external padding.
                            int anchorOffsetX = resolvedAnchorType == ToolTipWindowResolvedAnchorType.TopCentered ? fullWindowSize.Width / 2 : OffsetDistance;
                            retval.AddArc(tl, 180, 90);
                            retval.AddLine(anchorOffsetX - AnchorSize, CornerSize, anchorOffsetX, 0);
                            retval.AddLine(anchorOffsetX, 0, anchorOffsetX + AnchorSize, CornerSize);
                            retval.AddArc(tr, 270, 90);
                            retval.AddArc(br, 360, 90);
                            retval.AddArc(bl, 90, 90);
                        }
                        break;
                    case ToolTipWindowResolvedAnchorType.LeftCentered:
                    case ToolTipWindowResolvedAnchorType.LeftOffset:
                        {
                            // The left pointer is the last segment added, drawn bottom to top with
                            // its tip at x=0. CloseFigure then joins it back to the start of the
                            // TL arc, forming the upper part of the left edge.
                            int anchorOffsetY = resolvedAnchorType == ToolTipWindowResolvedAnchorType.LeftCentered ? fullWindowSize.Height / 2 : OffsetDistance;
                            retval.AddArc(tl, 180, 90);
                            retval.AddArc(tr, 270, 90);
                            retval.AddArc(br, 360, 90);
                            retval.AddArc(bl, 90, 90);
                            retval.AddLine(CornerSize, anchorOffsetY + CornerSize, 0, anchorOffsetY);
                            retval.AddLine(0, anchorOffsetY, CornerSize, anchorOffsetY - CornerSize);
                        }
                        break;
                    case ToolTipWindowResolvedAnchorType.RightCentered:
                    case ToolTipWindowResolvedAnchorType.RightOffset:
                        {
                            int anchorOffsetY = resolvedAnchorType == ToolTipWindowResolvedAnchorType.RightCentered ? fullWindowSize.Height / 2 : OffsetDistance;
                            retval.AddArc(tl, 180, 90);
                            retval.AddArc(tr, 270, 90);
                            // The right pointer sits between the TR and BR arcs and is drawn top
                            // to bottom, with its tip on the window's right edge.
                            retval.AddLine(windowSize.Width - CornerSize, anchorOffsetY - CornerSize, windowSize.Width, anchorOffsetY);
                            retval.AddLine(windowSize.Width, anchorOffsetY, windowSize.Width - CornerSize, anchorOffsetY + CornerSize);
                            retval.AddArc(br, 360, 90);
                            retval.AddArc(bl, 90, 90);
                        }
                        break;
                }
                // Closes the figure so the final point is joined back to the start of the TL arc.
                retval.CloseFigure();
            }
            catch
            {
                // A partly built path is disposed before the exception is passed on, so the caller
                // never receives it and it is not left undisposed.
                retval.Dispose();
                throw;
            }
            return retval;
        }

        #endregion

        #region GetExternalPadding

        /// <summary>
        /// Reserves an AnchorSize strip on the side where the pointer is drawn and leaves the
        /// others at zero; unknown types get the bottom strip.
        /// </summary>
        private static Padding GetExternalPadding(ToolTipWindowResolvedAnchorType resolvedAnchorType)
        {
            switch (resolvedAnchorType)
            {
                case ToolTipWindowResolvedAnchorType.BottomCentered:
                case ToolTipWindowResolvedAnchorType.BottomOffset:
                    return new Padding(0, 0, 0, AnchorSize);
                case ToolTipWindowResolvedAnchorType.TopCentered:
                case ToolTipWindowResolvedAnchorType.TopOffset:
                    return new Padding(0, AnchorSize, 0, 0);
                case ToolTipWindowResolvedAnchorType.LeftCentered:
                case ToolTipWindowResolvedAnchorType.LeftOffset:
                    return new Padding(AnchorSize, 0, 0, 0);
                case ToolTipWindowResolvedAnchorType.RightCentered:
                case ToolTipWindowResolvedAnchorType.RightOffset:
                    return new Padding(0, 0, AnchorSize, 0);
            }
            return new Padding(0, 0, 0, AnchorSize);
        }

        #endregion

        #region GetAlignmentPoint

        /// <summary>
        /// Picks the point on the target that the pointer tip must touch. A bottom pointer means
        /// the window sits above the target, so the tip touches the target's top centre. A top
        /// pointer touches its bottom centre, a left pointer (window to the right) its right
        /// middle, and a right pointer its left middle.
        /// </summary>
        private static Point GetAlignmentPoint(Rectangle desiredDisplayRectangle, ToolTipWindowResolvedAnchorType resolvedAnchorType)
        {
            switch (resolvedAnchorType)
            {
                case ToolTipWindowResolvedAnchorType.BottomCentered:
                case ToolTipWindowResolvedAnchorType.BottomOffset:
                    return new Point(desiredDisplayRectangle.Left + desiredDisplayRectangle.Width / 2, desiredDisplayRectangle.Top);
                case ToolTipWindowResolvedAnchorType.TopCentered:
                case ToolTipWindowResolvedAnchorType.TopOffset:
                    return new Point(desiredDisplayRectangle.Left + desiredDisplayRectangle.Width / 2, desiredDisplayRectangle.Bottom);
                case ToolTipWindowResolvedAnchorType.LeftCentered:
                case ToolTipWindowResolvedAnchorType.LeftOffset:
                    return new Point(desiredDisplayRectangle.Right, desiredDisplayRectangle.Top + desiredDisplayRectangle.Height / 2);
                case ToolTipWindowResolvedAnchorType.RightCentered:
                case ToolTipWindowResolvedAnchorType.RightOffset:
                    return new Point(desiredDisplayRectangle.Left, desiredDisplayRectangle.Top + desiredDisplayRectangle.Height / 2);
            }
            return new Point(desiredDisplayRectangle.Left + desiredDisplayRectangle.Width / 2, desiredDisplayRectangle.Top);
        }

        #endregion

        #region GetDisplayPoint

        /// <summary>
        /// Turns the alignment point into the window's top-left corner. Example, BottomCentered,
        /// target (200,300,40,20), window 120x70: the alignment point is (220,300) and the window
        /// goes to (160,230), so the tip at window (60,70) lands on (220,300). With BottomOffset
        /// the window goes to (190,230), and the tip at x=30 lands on x=220.
        /// </summary>
        private static Point GetDisplayPoint(Size windowSize, Rectangle desiredDisplayRectangle, ToolTipWindowResolvedAnchorType resolvedAnchorType)
        {
            Point alignmentPoint = GetAlignmentPoint(desiredDisplayRectangle, resolvedAnchorType);
            switch (resolvedAnchorType)
            {
                case ToolTipWindowResolvedAnchorType.BottomCentered:
                    return new Point(alignmentPoint.X - windowSize.Width / 2, alignmentPoint.Y - windowSize.Height);
                case ToolTipWindowResolvedAnchorType.BottomOffset:
                    return new Point(alignmentPoint.X - OffsetDistance, alignmentPoint.Y - windowSize.Height);
                case ToolTipWindowResolvedAnchorType.TopCentered:
                    return new Point(alignmentPoint.X - windowSize.Width / 2, alignmentPoint.Y);
                case ToolTipWindowResolvedAnchorType.TopOffset:
                    return new Point(alignmentPoint.X - OffsetDistance, alignmentPoint.Y);
                case ToolTipWindowResolvedAnchorType.LeftCentered:
                    return new Point(alignmentPoint.X, alignmentPoint.Y - windowSize.Height / 2);
                case ToolTipWindowResolvedAnchorType.LeftOffset:
                    return new Point(alignmentPoint.X, alignmentPoint.Y - OffsetDistance);
                case ToolTipWindowResolvedAnchorType.RightCentered:
                    return new Point(alignmentPoint.X - windowSize.Width, alignmentPoint.Y - windowSize.Height / 2);
                case ToolTipWindowResolvedAnchorType.RightOffset:
                    return new Point(alignmentPoint.X - windowSize.Width, alignmentPoint.Y - OffsetDistance);
            }
            return new Point(alignmentPoint.X - windowSize.Width / 2, alignmentPoint.Y - windowSize.Height);
        }

        #endregion

        #region ResolveAnchorType

        /// <summary>
        /// Vertical types prefer the window above the target (bottom pointer) when it fits below
        /// the working area's top; otherwise the window goes below. Example: target top 50, window
        /// height 70, screen top 0 gives 50 - 70 = -20 &lt; 0, so TopCentered. Horizontal types
        /// prefer the window to the right of the target (left pointer) when its right edge fits on
        /// screen; otherwise it goes to the left.
        /// </summary>
        private static ToolTipWindowResolvedAnchorType ResolveAnchorType(Size windowSize, Rectangle desiredDisplayRectangle, ToolTipWindowAnchorType anchorType)
        {
            switch (anchorType)
            {
                case ToolTipWindowAnchorType.BottomTopCentered:
                    if (desiredDisplayRectangle.Top - windowSize.Height >= CurrentScreenBounds(desiredDisplayRectangle.Location).Top)
                        return ToolTipWindowResolvedAnchorType.BottomCentered;
                    return ToolTipWindowResolvedAnchorType.TopCentered;
                case ToolTipWindowAnchorType.BottomTopOffset:
                    if (desiredDisplayRectangle.Top - windowSize.Height >= CurrentScreenBounds(desiredDisplayRectangle.Location).Top)
                        return ToolTipWindowResolvedAnchorType.BottomOffset;
                    return ToolTipWindowResolvedAnchorType.TopOffset;
                case ToolTipWindowAnchorType.LeftRightCentered:
                    if (desiredDisplayRectangle.Right + windowSize.Width <= CurrentScreenBounds(desiredDisplayRectangle.Location).Right)
                        return ToolTipWindowResolvedAnchorType.LeftCentered;
                    return ToolTipWindowResolvedAnchorType.RightCentered;
                case ToolTipWindowAnchorType.LeftRightOffset:
                    if (desiredDisplayRectangle.Right + windowSize.Width <= CurrentScreenBounds(desiredDisplayRectangle.Location).Right)
                        return ToolTipWindowResolvedAnchorType.LeftOffset;
                    return ToolTipWindowResolvedAnchorType.RightOffset;
            }
            // Unknown anchor types resolve the same way as BottomTopCentered.
            if (desiredDisplayRectangle.Top - windowSize.Height >= CurrentScreenBounds(desiredDisplayRectangle.Location).Top)
                return ToolTipWindowResolvedAnchorType.BottomCentered;
            return ToolTipWindowResolvedAnchorType.TopCentered;
        }

        /// <summary>
        /// Uses the working area of the screen containing (or nearest to) the target's top-left
        /// corner, so taskbars and docked bars count as unavailable space.
        /// </summary>
        private static Rectangle CurrentScreenBounds(Point displayPoint)
        {
            return Screen.FromPoint(displayPoint).WorkingArea;
        }

        #endregion
    }
}
