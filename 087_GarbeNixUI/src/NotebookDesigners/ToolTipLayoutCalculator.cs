using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using ActiproSoftware.MarkupLabel;

using GarbeNix.UI.ToolTip;

namespace NotebookDesigners
{
    /// <summary>
    /// The tooltip is laid out in a fixed order: measure the content, size the window including the
    /// pointer, pick the pointer side from the screen work area, place the window, then build the
    /// drawn outline and region outline.
    /// </summary>
    internal static class ToolTipLayoutCalculator
    {
        #region Constants

        /// <summary>Defines the anchor size of the ToolTip avatar.</summary>
        private const int AnchorSize = 10;

        /// <summary>Defines the corner size of the ToolTip avatar.</summary>
        private const int CornerSize = 10;

        /// <summary>Defines the distance between the anchor and the center for an offset anchor.</summary>
        private const int OffsetDistance = 30;

        #endregion

        #region Methods: Public Static

        /// <summary>Creates the tooltip window properties.</summary>
        /// <param name="g">Current graphics object.</param>
        /// <param name="font">The <see cref="Font"/> to be used for the text.</param>
        /// <param name="text">The tooltip content.</param>
        /// <param name="markupLabel">The label used to measure markup content.</param>
        /// <returns>The properties of the tooltip window defining size, and shape.</returns>
        public static ToolTipWindowLayout CalculateLayout(
            Graphics g,
            Font font,
            ToolTipRequest text,
            ActiproSoftware.MarkupLabel.MarkupLabel markupLabel)
        {
            // we need to know how much space the internals need
            // first we get the internal size the image and text occupy if
            // no wordwrapping is used
            Padding pContentImage = GetInternalPadding(text.ContentImage);
            // Spaces are measured unwrapped when DisableWordWrap is set. The result is the
            // plain-text width, which also caps the markup width below.
            Size internalSize = GetTextSize(
                text.Content,
                text.DisableWordWrap,
                g,
                font,
                pContentImage);

            if (text.IsMarkup)
            {
                markupLabel.Text = text.Content;

                // The width measured as plain text becomes the wrap limit, so markup breaks within
                // the same width. The preferred size then replaces the measured size entirely.
                markupLabel.MaxWidth = internalSize.Width;
                internalSize = markupLabel.GetPreferredSize();

                // arrange the control so we know how big the text portion is
                markupLabel.Arrange(new Rectangle(Point.Empty, internalSize));
                // The label must be arranged and laid out at its final size before the caller
                // draws it.
                markupLabel.UpdateLayout();
            }

            // now we get the window size of the tooltip
            // the tooltip window size is the internal size and the anchor space
            Size windowSize = GetWindowSize(
                internalSize,
                pContentImage,
                text.AnchorType,
                text.ContentImage);

            // now we know the window size and we can resolve any auto anchors
            ToolTipWindowResolvedAnchorType resolvedAnchorType = ResolveAnchorType(
                windowSize,
                text.TargettedRectangle,
                text.AnchorType);

            // now we know the window size and the anchor position we can meassure
            // some points that are important
            Point displayPoint = GetDisplayPoint(windowSize, text.TargettedRectangle, resolvedAnchorType);
            // The anchor space sits on the side the pointer leaves from. It is added to the
            // content and corner positions so they clear the pointer.
            Padding pExternalPadding = GetExternalPadding(resolvedAnchorType);

            // These are the top-left positions of the 10x10 corner arc boxes, moved in by the
            // anchor space. For example, a 220x70 BottomCentered window has padding bottom 10,
            // which gives lTop 0, tTop 0, rLeft 210 and bTop 50. The bottom arcs then end at y 60,
            // where the pointer starts.
            int lTop = pExternalPadding.Left;
            int tTop = pExternalPadding.Top;
            int rLeft = windowSize.Width - AnchorSize - pExternalPadding.Right;
            int bTop = windowSize.Height - AnchorSize - pExternalPadding.Bottom;

            // create paths for the shape of the ToolTip window
            Rectangle topLeft = new Rectangle(lTop, tTop, AnchorSize, AnchorSize);
            Rectangle topRight = new Rectangle(rLeft, tTop, AnchorSize, AnchorSize);
            Rectangle bottomLeft = new Rectangle(lTop, bTop, AnchorSize, AnchorSize);
            Rectangle bottomRight = new Rectangle(rLeft, bTop, AnchorSize, AnchorSize);

            // The pointer tip of this outline lands on the alignment point only because the joint
            // here and the display point agree. A centered anchor uses half the width or height in
            // both places, and an offset anchor uses OffsetDistance in both. For example, a 220x70
            // BottomCentered window over a target whose alignment point is (140,200) is placed at
            // (30,130), and its joint is at 110, so the tip sits at 30+110=140.
            GraphicsPath windowPath = CreateWindowShape(topLeft, topRight, bottomRight, bottomLeft, windowSize, resolvedAnchorType);
            GraphicsPath regionPath = CreateRegionShape(topLeft, topRight, bottomRight, bottomLeft, windowSize, resolvedAnchorType);

            // The content rectangle is offset by both the image/margin padding and the anchor
            // space. For example, with a left image 32 wide and a pointer below, it starts at
            // (52,10).
            return new ToolTipWindowLayout(
                new Rectangle(
                    displayPoint,
                    windowSize),
                new Rectangle(
                    pContentImage.Left + pExternalPadding.Left,
                    pContentImage.Top + pExternalPadding.Top,
                    internalSize.Width,
                    internalSize.Height),
                new Rectangle(
                    pExternalPadding.Left,
                    pExternalPadding.Top,
                    windowSize.Width - pExternalPadding.Left,
                    windowSize.Height - pExternalPadding.Top),
                new Point(
                    pExternalPadding.Left + AnchorSize,
                    pExternalPadding.Top + AnchorSize),
                windowPath,
                regionPath);
        }

        #endregion

        #region Methods: Private Static

        /// <summary>Gets the work area of the screen containing the given position.</summary>
        /// <param name="displayPoint">The display position.</param>
        /// <returns>The usable display rectangle.</returns>
        private static Rectangle CurrentScreenBounds(Point displayPoint)
        {
            // screen rect in which the tooltip is placed
            return Screen.FromPoint(displayPoint).WorkingArea;
        }

        /// <summary>Gets the alignment point to which the ToolTip anchor should point to.</summary>
        /// <param name="desiredDisplayRectangle">The desired display rectangle.</param>
        /// <param name="resolvedAnchorType">Type of the resolved anchor.</param>
        /// <returns>The alignment point.</returns>
        private static Point GetAlignmentPoint(
            Rectangle desiredDisplayRectangle,
            ToolTipWindowResolvedAnchorType resolvedAnchorType)
        {
            // The default covers BottomCentered, BottomOffset and any unlisted value. In that case
            // the pointer aims at the middle of the target's top edge.
            switch (resolvedAnchorType)
            {
                // the tip is displayed above the content and points to the bottom
                default:
                    // centered over line/target, pointing down
                    return new Point(
                        desiredDisplayRectangle.Left + desiredDisplayRectangle.Width / 2,
                        desiredDisplayRectangle.Top);

                // the tip is displayed to the bottom of the content
                // and points to the top
                case ToolTipWindowResolvedAnchorType.TopCentered:
                case ToolTipWindowResolvedAnchorType.TopOffset:
                    // centered over line/target, pointing up
                    return new Point(
                        desiredDisplayRectangle.Left + desiredDisplayRectangle.Width / 2,
                        desiredDisplayRectangle.Bottom);

                // the tip is displayed to the right of the content and points to the left
                case ToolTipWindowResolvedAnchorType.LeftCentered:
                case ToolTipWindowResolvedAnchorType.LeftOffset:
                    // centered over line/target, pointing left
                    return new Point(
                        desiredDisplayRectangle.Right,
                        desiredDisplayRectangle.Top + desiredDisplayRectangle.Height / 2);

                // the tip is displayed to the left of the content and points to the right
                case ToolTipWindowResolvedAnchorType.RightCentered:
                case ToolTipWindowResolvedAnchorType.RightOffset:
                    // centered over line/target, pointing right
                    return new Point(
                        desiredDisplayRectangle.Left,
                        desiredDisplayRectangle.Top + desiredDisplayRectangle.Height / 2);
            }
        }

        /// <summary>
        /// Gets the display point of the ToolTip window for the given desired 
        /// display rectangle and the given ToolTip window anchor type.
        /// </summary>
        /// <param name="windowSize">Size of the window.</param>
        /// <param name="desiredDisplayRectangle">The desired display rectangle that should be wrapped with the ToolTip window.</param>
        /// <param name="resolvedAnchorType">The ToolTip window anchor type.</param>
        /// <returns>The display point for the ToolTip window.</returns>
        private static Point GetDisplayPoint(
            Size windowSize,
            Rectangle desiredDisplayRectangle, 
            ToolTipWindowResolvedAnchorType resolvedAnchorType)
        {
            // The window is positioned so its pointer tip lands on the alignment point. Offset
            // types place the tip OffsetDistance from the window's left or top edge.
            Point alignmentPoint = GetAlignmentPoint(desiredDisplayRectangle, resolvedAnchorType);
            switch (resolvedAnchorType)
            {
                default:
                    // the tip is displayed above the content and points to the bottom
                    // centered over line/target, pointing down

                    return new Point(
                        alignmentPoint.X - windowSize.Width / 2,
                        alignmentPoint.Y - windowSize.Height);

                // For example, with alignment point (140,200) and a 220x70 window, the window is
                // placed at (110,130), and the tip ends up 30 in from the left edge.
                case ToolTipWindowResolvedAnchorType.BottomOffset:
                    // the tip is displayed above the content and points to the bottom
                    // offset over line/target, pointing down

                    return new Point(
                       alignmentPoint.X - OffsetDistance,
                       alignmentPoint.Y - windowSize.Height);

                case ToolTipWindowResolvedAnchorType.TopCentered:
                    // the tip is displayed to the bottom of the content
                    // and points to the top
                    // centered over line/target, pointing up
                    return new Point(
                        alignmentPoint.X - windowSize.Width / 2,
                        alignmentPoint.Y);

                case ToolTipWindowResolvedAnchorType.TopOffset:
                    // the tip is displayed to the bottom of the content
                    // and points to the top
                    // offset over line/target, pointint up
                    return new Point(
                      alignmentPoint.X - OffsetDistance,
                      alignmentPoint.Y);

                case ToolTipWindowResolvedAnchorType.LeftCentered:
                    // the tip is displayed to the right of the content
                    // and points to the left
                    // centered over line/target, pointing left
                    return new Point(
                        alignmentPoint.X,
                        alignmentPoint.Y - windowSize.Height / 2);

                case ToolTipWindowResolvedAnchorType.LeftOffset:
                    // the tip is displayed to the right of the content
                    // and points to the left
                    // offset over line/target, pointing left
                    return new Point(
                        alignmentPoint.X,
                        alignmentPoint.Y - OffsetDistance);

                // the tip is displayed to the left of the content and points to the right
                // centered over target, pointing right
                case ToolTipWindowResolvedAnchorType.RightCentered:
                    return new Point(
                        alignmentPoint.X - windowSize.Width,
                        alignmentPoint.Y - windowSize.Height / 2);

                // the tip is displayed to the left of the content and points to the right
                // offset over target, pointing right
                case ToolTipWindowResolvedAnchorType.RightOffset:
                    return new Point(
                        alignmentPoint.X - windowSize.Width,
                        alignmentPoint.Y - OffsetDistance);
            }
        }

        /// <summary>
        /// Gets the external padding for the resolved anchor type. This is the 
        /// place to store the anchor.
        /// </summary>
        /// <param name="resolvedAnchorType">The resolved anchor type.</param>
        /// <returns>The external padding for the resolved anchor type.</returns>
        private static Padding GetExternalPadding(ToolTipWindowResolvedAnchorType resolvedAnchorType)
        {
            // The default gives any unlisted type the bottom anchor space, consistent with the
            // default pointer shape.
            switch (resolvedAnchorType)
            {
                // the tip is displayed above the content and points to the bottom
                default:
                    return new Padding(0, 0, 0, AnchorSize);

                // the tip is displayed to the bottom of the content
                // and points to the top
                case ToolTipWindowResolvedAnchorType.TopCentered:
                case ToolTipWindowResolvedAnchorType.TopOffset:
                    return new Padding(0, AnchorSize, 0, 0);

                // the tip is displayed to the right of the content
                // and points to the left
                case ToolTipWindowResolvedAnchorType.LeftCentered:
                case ToolTipWindowResolvedAnchorType.LeftOffset:
                    return new Padding(AnchorSize, 0, 0, 0);

                // the tip is displayed to the left of the content and points to the right
                case ToolTipWindowResolvedAnchorType.RightCentered:
                case ToolTipWindowResolvedAnchorType.RightOffset:
                    return new Padding(0, 0, AnchorSize, 0);
            }
        }

        /// <summary>
        /// Gets the internal padding for the given content image. The returned
        /// padding specifies how further content should be placed inside the 
        /// avatar.
        /// </summary>
        /// <param name="contentImage">The content image.</param>
        /// <returns>The internal padding for the given content image.</returns>
        private static Padding GetInternalPadding(Image contentImage)
        {
            // With no image, the content gets an even 10-pixel margin on all sides.
            if (contentImage == null)
                return new Padding(AnchorSize);

            // The image column reserves 20 pixels plus the image width on the left. Text is laid
            // out to the right of the image.
            return new Padding(20 + contentImage.Width, AnchorSize, AnchorSize, AnchorSize);
        }

        /// <summary>
        /// Creates a tooltip window with specified anchor point.
        /// </summary>
        /// <param name="topLeft">The top left anchor.</param>
        /// <param name="topRight">The top right anchor.</param>
        /// <param name="bottomRight">The bottom right anchor.</param>
        /// <param name="bottomLeft">The bottom left anchor.</param>
        /// <param name="windowSize">Size of the window.</param>
        /// <param name="resolvedAnchorType">Type of the resolved anchor.</param>
        /// <returns>The created tooltip window shape.</returns>
        private static GraphicsPath CreateWindowShape(
            Rectangle topLeft,
            Rectangle topRight,
            Rectangle bottomRight,
            Rectangle bottomLeft,
            Size windowSize,
            ToolTipWindowResolvedAnchorType resolvedAnchorType)
        {
            // The joint base is the same size as the outline here. Only the region shape passes a
            // different size.
            return CreateWindowShape(topLeft, topRight, bottomRight, bottomLeft, windowSize, windowSize, resolvedAnchorType);
        }

        /// <summary>
        /// Creates a tooltip window with specified anchor point.
        /// </summary>
        /// <param name="topLeft">The top left anchor.</param>
        /// <param name="topRight">The top right anchor.</param>
        /// <param name="bottomRight">The bottom right anchor.</param>
        /// <param name="bottomLeft">The bottom left anchor.</param>
        /// <param name="windowSize">Size of the outline.</param>
        /// <param name="jointBaseSize">Size from which the pointer position is derived.</param>
        /// <param name="resolvedAnchorType">Type of the resolved anchor.</param>
        /// <returns>The created tooltip window shape.</returns>
        private static GraphicsPath CreateWindowShape(
            Rectangle topLeft,
            Rectangle topRight,
            Rectangle bottomRight,
            Rectangle bottomLeft,
            Size windowSize,
            Size jointBaseSize,
            ToolTipWindowResolvedAnchorType resolvedAnchorType)
        {
            // create the region for the avatar as avatar
            GraphicsPath path = new GraphicsPath();
            // The path is disposed on failure so a half-built GDI+ path is not leaked. On success
            // the caller owns the returned path.
            try
            {
                // GraphicsPath joins each new arc or line to the end of the previous one. The
                // pointer lines must be inserted between the two corners they sit between, in
                // clockwise order. Adding them anywhere else draws a line across the outline.
                switch (resolvedAnchorType)
                {
                    // the tip is displayed above the content and points to the bottom
                    default:
                        // This default branch serves BottomCentered, BottomOffset and any unlisted
                        // value. Only BottomCentered gets the centered joint; every other value
                        // takes OffsetDistance.
                        int bJoint = resolvedAnchorType == ToolTipWindowResolvedAnchorType.BottomCentered
                            // centered, the pointer is located half the window width
                            ? jointBaseSize.Width / 2
                            // offset, the pointer is located OffsetDistance away from the left
                            : OffsetDistance;

                        // Top left
                        path.AddArc(topLeft, 180, 90);
                        // Top Right
                        path.AddArc(topRight, 270, 90);
                        // Bottom Right
                        path.AddArc(bottomRight, 360, 90);
                        // Pointer right side
                        path.AddLine(
                            bJoint + AnchorSize,
                            windowSize.Height - AnchorSize,
                            bJoint,
                            windowSize.Height);
                        // Point bottom
                        path.AddLine(
                            bJoint,
                            windowSize.Height,
                            bJoint - AnchorSize,
                            windowSize.Height - AnchorSize);

                        // Bottom Left
                        path.AddArc(bottomLeft, 90, 90);
                        break;

                    // the tip is displayed to the bottom of the content
                    // and points to the top
                    case ToolTipWindowResolvedAnchorType.TopCentered:
                    case ToolTipWindowResolvedAnchorType.TopOffset:
                        // The pointer runs along the top edge between the top-left and top-right
                        // arcs, and its tip is at y 0.
                        int tJoint = resolvedAnchorType == ToolTipWindowResolvedAnchorType.TopCentered
                            // centered
                            ? jointBaseSize.Width / 2
                            // offset
                            : OffsetDistance;

                        // Top left
                        path.AddArc(topLeft, 180, 90);

                        // Pointer
                        path.AddLine(tJoint - AnchorSize, AnchorSize, tJoint, 0);
                        path.AddLine(tJoint, 0, tJoint + AnchorSize, AnchorSize);

                        // Top Right
                        path.AddArc(topRight, 270, 90);
                        // Bottom Right
                        path.AddArc(bottomRight, 360, 90);
                        // Bottom Left
                        path.AddArc(bottomLeft, 90, 90);
                        break;

                    // the tip is displayed to the right of the content
                    // and points to the left
                    case ToolTipWindowResolvedAnchorType.LeftCentered:
                    case ToolTipWindowResolvedAnchorType.LeftOffset:
                        // The pointer is drawn last, after the bottom-left arc, on the left edge,
                        // and its tip is at x 0. CloseFigure then joins it back to the top-left
                        // arc.
                        int lJoint = resolvedAnchorType == ToolTipWindowResolvedAnchorType.LeftCentered
                            // centered
                            ? jointBaseSize.Height / 2
                            // offset
                            : OffsetDistance;

                        // Top left
                        path.AddArc(topLeft, 180, 90);
                        // Top Right
                        path.AddArc(topRight, 270, 90);
                        // Bottom Right
                        path.AddArc(bottomRight, 360, 90);
                        // Bottom Left
                        path.AddArc(bottomLeft, 90, 90);

                        // Pointer
                        path.AddLine(AnchorSize, lJoint + AnchorSize, 0, lJoint);
                        path.AddLine(0, lJoint, AnchorSize, lJoint - AnchorSize);
                        break;

                    // the tip is displayed to the left of the content and points to the right
                    case ToolTipWindowResolvedAnchorType.RightCentered:
                    case ToolTipWindowResolvedAnchorType.RightOffset:
                        // The pointer runs along the right edge between the top-right and
                        // bottom-right arcs, and its tip is at the full window width.
                        int rJoint = resolvedAnchorType == ToolTipWindowResolvedAnchorType.RightCentered
                            // centered
                            ? jointBaseSize.Height / 2
                            // offset
                            : OffsetDistance;

                        // Top left
                        path.AddArc(topLeft, 180, 90);
                        // Top Right
                        path.AddArc(topRight, 270, 90);

                        // Pointer
                        path.AddLine(windowSize.Width - AnchorSize, rJoint - AnchorSize, windowSize.Width, rJoint);
                        path.AddLine(windowSize.Width, rJoint, windowSize.Width - AnchorSize, rJoint + AnchorSize);

                        // Bottom Right
                        path.AddArc(bottomRight, 360, 90);
                        // Bottom Left
                        path.AddArc(bottomLeft, 90, 90);
                        break;
                }
                // The figure is closed so the last segment joins the first arc and the path can be
                // filled or used as a region.
                path.CloseFigure();
            }
            catch
            {
                path.Dispose();
                throw;
            }

            return path;
        }

        /// <summary>
        /// Creates the ToolTip window region shape.
        /// </summary>
        /// <param name="topLeft">The top left anchor.</param>
        /// <param name="topRight">The top right anchor.</param>
        /// <param name="bottomRight">The bottom right anchor.</param>
        /// <param name="bottomLeft">The bottom left anchor.</param>
        /// <param name="windowSize">Size of the window.</param>
        /// <param name="resolvedAnchorType">Type of the resolved anchor.</param>
        /// <returns>The ToolTip window region shape.</returns>
        private static GraphicsPath CreateRegionShape(
            Rectangle topLeft,
            Rectangle topRight,
            Rectangle bottomRight,
            Rectangle bottomLeft,
            Size windowSize,
            ToolTipWindowResolvedAnchorType resolvedAnchorType)
        {
            // The right and bottom corners move in by one pixel and the size shrinks by one. The
            // region outline then runs one pixel inside the drawn window outline instead of along
            // the path's outer edge.
            Rectangle topRightRegion = new Rectangle(topRight.Left - 1, topRight.Top, topRight.Width, topRight.Height);
            Rectangle bottomRightRegion = new Rectangle(bottomRight.Left - 1, bottomRight.Top - 1, bottomRight.Width, bottomRight.Height);
            Rectangle bottomLeftRegion = new Rectangle(bottomLeft.Left, bottomLeft.Top - 1, bottomLeft.Width, bottomLeft.Height);
            Size size = new Size(windowSize.Width - 1, windowSize.Height - 1);

            // The full windowSize is passed as the joint base so the pointer sits where it does in
            // the window shape. Deriving it from the shrunken size would shift the centered
            // pointer by half a pixel, rounded, relative to the drawn outline.
            return CreateWindowShape(
                topLeft,
                topRightRegion,
                bottomRightRegion,
                bottomLeftRegion,
                size,
                windowSize,
                resolvedAnchorType);
        }

        /// <summary>Gets the size of the text using the specified configuration.</summary>
        /// <param name="content">The content of the ToolTip window which will be measured.</param>
        /// <param name="noLineBreak">Flags that specifies whether to preserve spacing instead of wrapping text at each space.</param>
        /// <param name="g">Current graphics object.</param>
        /// <param name="f">The font.</param>
        /// <param name="internalPadding">The internal padding.</param>
        /// <returns>Returns the size of the text non clipped using the specific options.</returns>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "GarbeNix.UI.Helper.GraphicsHelper.GetGoldenRatioSize(System.Drawing.IDeviceContext,System.String,System.Drawing.Font,System.Windows.Forms.Padding)", Justification = "Passed in as replacement character in invariant language.")]
        private static Size GetTextSize(string content, bool noLineBreak, IDeviceContext g, Font f, Padding internalPadding)
        {
            // this hack makes sure spaces are not trimmed and hopefully no
            // regular '¬' character is included in the text
            var ctxt = content;
            if (noLineBreak)
            {
                // A space replaced by '¬' is not a break or trim point, so the text is measured as
                // one unbroken run. Content must not be null here, since Replace is called on it.
                ctxt = content.Replace(" ", "¬");
            }
            return GarbeNix.UI.Helper.GraphicsHelper.GetGoldenRatioSize(g, ctxt, f, internalPadding);
        }

        /// <summary>
        /// Gets the size of the window.
        /// </summary>
        /// <param name="textSize">Size of the text.</param>
        /// <param name="internalPadding">The internal padding.</param>
        /// <param name="anchorType">Type of the anchor.</param>
        /// <param name="contentImage">The content image.</param>
        /// <returns>The size of the window given the inputs.</returns>
        private static Size GetWindowSize(Size textSize, Padding internalPadding, ToolTipWindowAnchorType anchorType, Image contentImage)
        {
            // For example, text 200x40 with a 32-wide, 32-high image gives padding left 52 and 10
            // elsewhere. That makes w=200+62=262 and h=max(40,32)+20=60, then 70 with an above or
            // below pointer.
            int w = textSize.Width + internalPadding.Horizontal;
            int imageHeight = contentImage != null ? contentImage.Height : 0;
            int h = Math.Max(textSize.Height, imageHeight) + internalPadding.Vertical;
            // The anchor space is added only on the axis the pointer uses. This must match the
            // resolved type's external padding, or content and outline will overlap the pointer.
            // Any unlisted value gets the vertical anchor space.
            switch (anchorType)
            {
                case ToolTipWindowAnchorType.LeftRightCentered:
                case ToolTipWindowAnchorType.LeftRightOffset:
                    // the tip is displayed to the right or left of the content and points to the left or right
                    w += AnchorSize;
                    break;
                case ToolTipWindowAnchorType.BottomTopCentered:
                case ToolTipWindowAnchorType.BottomTopOffset:
                default:
                    // the tip is displayed above or to the bottom of the content and points to the bottom or top
                    h += AnchorSize;
                    break;
            }
            
            return new Size(w, h);
        }

        /// <summary>
        /// Resolves the auto avatar under the specified conditions.
        /// </summary>
        /// <param name="windowSize">Size of the window.</param>
        /// <param name="desiredDisplayRectangle">The desired display rectangle.</param>
        /// <param name="anchorType">Type of the window anchor.</param>
        /// <returns>The resolved ToolTip window anchor type.</returns>
        private static ToolTipWindowResolvedAnchorType ResolveAnchorType(
            Size windowSize,
            Rectangle desiredDisplayRectangle,
            ToolTipWindowAnchorType anchorType)
        {
            // Unlisted anchor types fall through to the centered above/below choice.
            switch (anchorType)
            {
                case ToolTipWindowAnchorType.BottomTopCentered:
                default:
                    // The screen is chosen by the target's top-left corner. The window goes above
                    // when its full height, anchor included, fits between the target top and the
                    // work area top. Otherwise it goes below, and space below is not checked.
                    if ((desiredDisplayRectangle.Top - windowSize.Height) >= CurrentScreenBounds(desiredDisplayRectangle.Location).Top)
                        return ToolTipWindowResolvedAnchorType.BottomCentered;
                    else
                        return ToolTipWindowResolvedAnchorType.TopCentered;

                case ToolTipWindowAnchorType.BottomTopOffset:
                    // avatar overflows top of possible display area
                    if ((desiredDisplayRectangle.Top - windowSize.Height) >= CurrentScreenBounds(desiredDisplayRectangle.Location).Top)
                        return ToolTipWindowResolvedAnchorType.BottomOffset;
                    else
                        return ToolTipWindowResolvedAnchorType.TopOffset;

                case ToolTipWindowAnchorType.LeftRightCentered:
                    // avatar fits to the right of the target
                    if ((desiredDisplayRectangle.Right + windowSize.Width) <= CurrentScreenBounds(desiredDisplayRectangle.Location).Right)
                        return ToolTipWindowResolvedAnchorType.LeftCentered;
                    else
                        return ToolTipWindowResolvedAnchorType.RightCentered;

                case ToolTipWindowAnchorType.LeftRightOffset:
                    if ((desiredDisplayRectangle.Right + windowSize.Width) <= CurrentScreenBounds(desiredDisplayRectangle.Location).Right)
                        return ToolTipWindowResolvedAnchorType.LeftOffset;
                    else
                        return ToolTipWindowResolvedAnchorType.RightOffset;
            }
        }

        #endregion
    }
}
