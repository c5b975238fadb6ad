/*
 * Draws a parsed SSIS control flow or data flow graph into a bitmap. Render shifts every item so
 * that the top-left-most one sits at the origin and sizes the image from the shifted bounds. It
 * then asks each item to draw itself through Accept, a double dispatch back into this renderer
 * (SsisComponent, for one, calls RenderItem). Precedence constraints are drawn before other items
 * at the top level; inside expanded containers, data flow paths are drawn first as well. The
 * colours, font, pen width and corner radius set in the constructor are shared by all drawing
 * calls.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Helper;

namespace GarbeNix.Common.Providers.Ssis2017.Parser {
    internal abstract class PackageRenderer : IPackageRenderer {
        /// <summary>
        /// Icons are drawn at 32 by 32 pixels, scaled from whatever size the source image has.
        /// </summary>
        private const int IconSize = 32;

        private const int OuterPaddingX = 5;

        private const int IconToTextPaddingX = 5;

        private const int ContainerIconPaddingLeft = 8;

        private const int DefaultCornerRadius = 20;

        /// <summary>
        /// Equals OuterPaddingX 5 + IconSize 32 + IconToTextPaddingX 5, so item text starts just
        /// right of the icon.
        /// </summary>
        private const int IconTextPaddingLeft = 42;

        /// <summary>
        /// Equals IconTextPaddingLeft 42 plus a 5-pixel right margin; it is subtracted from the box
        /// width to size the text area.
        /// </summary>
        private const int IconTextPaddingTotal = 47;

        /// <summary>
        /// Equals ContainerIconPaddingLeft 8 + IconSize 32 + IconToTextPaddingX 5.
        /// </summary>
        private const int ContainerIconTextPaddingLeft = 45;

        /// <summary>
        /// Equals ContainerIconTextPaddingLeft 45 plus a 5-pixel right margin.
        /// </summary>
        private const int ContainerIconTextPaddingTotal = 50;

        protected PackageRenderer() {
            // Only the family of this font is used when names are drawn; the size is fixed at 8
            // points there.
            Font = new Font(SystemFonts.SmallCaptionFont.FontFamily, 9.0f);
            PenWidth = 1.0f;
            CornerRadius = DefaultCornerRadius;

            SuccessPathColor = Color.FromArgb(0, 128, 0);
            FailurePathColor = Color.FromArgb(128, 0, 0);
            CompletionPathColor = Color.FromArgb(0, 0, 128);
            NodeBackgroundColor = Color.FromArgb(0xf0, 0xf0, 0xf0);
            NodeBorderColor = Color.FromArgb(128, 128, 128);
        }

        /// <summary>
        /// Used for node border pens and to widen item rectangles and the image, so that a border
        /// centred on an item's edge stays inside the bitmap.
        /// </summary>
        protected float PenWidth { get; private set; }

        public Font Font { get; set; }

        protected int CornerRadius { get; set; }

        protected Color SuccessPathColor { get; set; }

        protected Color FailurePathColor { get; set; }

        protected Color CompletionPathColor { get; set; }

        protected Color NodeBackgroundColor { get; set; }

        protected Color NodeBorderColor { get; set; }

        /// <summary>
        /// Moves each item in place by the offsets and recurses into every container's Children, so
        /// nested items move together with their parent.
        /// </summary>
        public static void ApplyOffsets(IList<SsisItem> items, float offsetX, float offsetY) {
            items.Each(x => x.Translate(offsetX, offsetY));

            items.OfType<SsisContainer>().Each(x => ApplyOffsets(x.Children, offsetX, offsetY));
        }

        /// <summary>
        /// Changes the items' positions as a side effect: afterwards the smallest top-level X and Y
        /// are 0, so rendering the same list again shifts nothing.
        /// </summary>
        public Image Render(IList<SsisItem> items) {
            if(!items.Any()) {
                // An empty list yields a blank 1x1 bitmap instead of letting Min throw on an empty
                // sequence.
                return new Bitmap(1, 1, PixelFormat.Format32bppArgb);
            }

            // Bounds are taken from top-level items only.
            float minX = items.Min(x => x.Position.X);
            float minY = items.Min(x => x.Position.Y);

            ApplyOffsets(items, -minX, -minY);

            float maxX = items.Max(x => x.Position.X + x.Size.Width);
            float maxY = items.Max(x => x.Position.Y + x.Size.Height);

            // Example: a rightmost edge at 150.2 with PenWidth 1 gives Ceiling(151.2) = 152
            // pixels, leaving room for the outer half of the border.
            int width = (int)Math.Ceiling(maxX + this.PenWidth);
            int height = (int)Math.Ceiling(maxY + this.PenWidth);

            System.Drawing.Bitmap image = new Bitmap(width, height, PixelFormat.Format32bppArgb);

            using(Graphics graphics = Graphics.FromImage(image)) {
                this.SetupGraphics(graphics);

                graphics.Clear(Color.White);

                // Constraints go first, so nodes painted afterwards cover the line ends.
                items.Where(x => x is SsisPrecedenceConstraint).Each(x => this.Render(graphics, x));
                items.Where(x => !(x is SsisPrecedenceConstraint)).Each(x => this.Render(graphics, x));

            }
            return image;
        }

        /// <summary>
        /// Virtual so that a subclass can change the quality settings; anti-aliasing is used for
        /// both shapes and text.
        /// </summary>
        public virtual void SetupGraphics(Graphics graphics) {
            if(graphics == null) {
                throw new System.ArgumentNullException("graphics");
            }

            graphics.InterpolationMode = InterpolationMode.Low;
            graphics.SmoothingMode = SmoothingMode.AntiAlias;
            graphics.PixelOffsetMode = PixelOffsetMode.None;
            graphics.CompositingQuality = CompositingQuality.HighSpeed;
            graphics.SmoothingMode = SmoothingMode.AntiAlias;
            graphics.TextRenderingHint = TextRenderingHint.AntiAlias;
        }

        /// <summary>
        /// Draws one item and then, only for an expanded container, its children: constraints and
        /// data flow paths first, then the rest. Each child goes through this same method, so
        /// deeper containers recurse.
        /// </summary>
        private void Render(Graphics graphics, SsisItem item) {
            if(graphics == null) {
                throw new System.ArgumentNullException("graphics");
            }

            item.Accept(this, graphics);

            var container = item as SsisContainer;
            if(container != null && container.IsExpanded) {
                container.Children.Where(x => x is SsisPrecedenceConstraint || x is SsisDataflowPath).Each(x => this.Render(graphics, x));
                container.Children.Where(x => !(x is SsisPrecedenceConstraint) && !(x is SsisDataflowPath)).Each(x => this.Render(graphics, x));
            }
        }

        public void RenderPrecedenceConstraint(Graphics graphics, SsisPrecedenceConstraint precedenceConstraint) {
            if(precedenceConstraint == null) {
                throw new System.ArgumentNullException("precedenceConstraint");
            }

            // The colour is picked from the constraint's value type; the stroke and arrowhead
            // drawing is shared with data flow paths.
            RenderPath(graphics, precedenceConstraint, this.GetPrecedenceConstraintColor(precedenceConstraint.ValueType));

        }

        /// <summary>
        /// Builds the arrowhead as a triangle whose base is centred on start, perpendicular to the
        /// start-to-end direction, and whose tip is end. Example: start (0,0) and end (0,4) give
        /// angle π/2 and radius 2, so the base corners are about (2,0) and (-2,0).
        /// </summary>
        private static void AddEndConnector(PointF start, PointF end, GraphicsPath path) {
            float angle = AngleFrom(end, start);
            float radius = DistanceFrom(end, start) / 2;

            PointF connector1 = Project(start, angle - (Math.PI / 2), radius);
            PointF connector2 = Project(start, angle + (Math.PI / 2), radius);


            path.AddPolygon(new [] { connector1, end, connector2 });
            path.CloseFigure();
        }

        /// <summary>
        /// Failure and Completion have their own colours; every other value type falls through to
        /// SuccessPathColor.
        /// </summary>
        private Color GetPrecedenceConstraintColor(SsisPrecedenceConstraintValueType operationType) {
            switch(operationType) {
                case SsisPrecedenceConstraintValueType.Failure:
                    return FailurePathColor;
                case SsisPrecedenceConstraintValueType.Completion:
                    return CompletionPathColor;
                default:
                    return SuccessPathColor;
            }
        }

        private Color GetDataFlowPathColor(SsisDataflowPath path) {
            // Error outputs share the failure colour; all other outputs use the success colour.
            return path.IsErrorOutput ? this.FailurePathColor : this.SuccessPathColor;
        }

        public void RenderDataflowPath(Graphics graphics, SsisDataflowPath dataflowPath) {
            RenderPath(graphics, dataflowPath, this.GetDataFlowPathColor(dataflowPath));
        }

        /// <summary>
        /// Strokes all segments as one path with a 2-pixel pen, whatever PenWidth is. It then
        /// resets and reuses the same GraphicsPath for the arrowhead, which is filled in the same
        /// colour.
        /// </summary>
        private static void RenderPath(Graphics graphics, SsisPath dataFlowPath, Color color) {
            using(var pen = new Pen(color, 2.0f))
            using(Brush brush = new SolidBrush(color))
            using(GraphicsPath path = new GraphicsPath()) {

                dataFlowPath.Segments.Each(x => x.AddToPath(path));

                graphics.DrawPath(pen, path);

                path.Reset();

                AddEndConnector(dataFlowPath.ConnectorStart, dataFlowPath.ConnectorEnd, path);

                graphics.FillPath(brush, path);
            }
        }

        public static float DistanceFrom(PointF point1, PointF point2) {
            float dx = point2.X - point1.X;
            float dy = point2.Y - point1.Y;
            return (float)Math.Sqrt(dx * dx + dy * dy);
        }

        /// <summary>
        /// Returns the point that lies radius away from centerPoint along angle, given in radians;
        /// for example, centre (1,1), angle 0 and radius 2 give (3,1).
        /// </summary>
        public static PointF Project(PointF centerPoint, double angle, float radius) {
            double sin = Math.Sin(angle);
            double cos = Math.Cos(angle);
            return new PointF(centerPoint.X + (float)(radius * cos), centerPoint.Y + (float)(radius * sin));
        }

        /// <summary>
        /// Returns the direction from centerPoint to point in radians, from -π to π; because GDI's
        /// y axis points down, positive angles turn clockwise on screen.
        /// </summary>
        public static float AngleFrom(PointF point, PointF centerPoint) {
            return (float)Math.Atan2(point.Y - centerPoint.Y, point.X - centerPoint.X);
        }

        /// <summary>
        /// Draws a plain node: a rounded box, an optional icon centred vertically at the left, and
        /// the item name centred vertically and cut with an ellipsis when it doesn't fit.
        /// </summary>
        public void RenderItem(Graphics graphics, SsisItem item) {
            if(graphics == null) {
                throw new System.ArgumentNullException("graphics");
            }
            if(item == null) {
                throw new System.ArgumentNullException("item");
            }

            using(Brush brush = new SolidBrush(this.NodeBackgroundColor))
            using(Brush textBrush = new SolidBrush(Color.Black))
            using(Pen borderPen = new Pen(this.NodeBorderColor, this.PenWidth)) {
                Rectangle rectangle = this.GetItemRectangle(item);

                graphics.RenderRoundedRect(rectangle, borderPen, brush, true, true, this.CornerRadius, true);

                RectangleF textArea;

                // If the item has an icon, we'll draw it
                if(item.Icon != null) {
                    // Example: a 42-pixel-high box gives (42 - 32) / 2 = 5 pixels above the icon.
                    float iconTopPaddingY = (rectangle.Height - IconSize) / 2.0f;

                    graphics.DrawImage(item.Icon, new Rectangle(OuterPaddingX + rectangle.Left, (int)(iconTopPaddingY + rectangle.Top), IconSize, IconSize), new Rectangle(0, 0, item.Icon.Width, item.Icon.Height), GraphicsUnit.Pixel);

                    textArea = new RectangleF(rectangle.Left + IconTextPaddingLeft, rectangle.Top, rectangle.Width - IconTextPaddingTotal, rectangle.Height);
                }
                else {
                    // Without an icon, the text gets a 5-pixel margin on each side, 10 in total.
                    textArea = new RectangleF(rectangle.Left + OuterPaddingX, rectangle.Top, rectangle.Width - 10, rectangle.Height);
                }

                // draw the text
                using(var stringFormat = new StringFormat()) {
                    stringFormat.Alignment = StringAlignment.Near;
                    stringFormat.LineAlignment = StringAlignment.Center;
                    stringFormat.Trimming = StringTrimming.EllipsisCharacter;


                    // Names are always drawn at 8 points in the configured family, whatever the
                    // size of Font.
                    using(var font = new Font(this.Font.FontFamily, 8.0f)) {
                        graphics.DrawString(item.Name, font, textBrush, textArea, stringFormat);
                    }
                }
            }
        }

        private Rectangle GetItemRectangle(SsisItem item) {
            // Grows the item by PenWidth on every side, truncating the corner and rounding the
            // size up; for example, position (10.4, 20), size 100x40 and PenWidth 1 give X 9, Y
            // 19, width 102 and height 42.
            return new Rectangle((int)(item.Position.X - this.PenWidth), (int)(item.Position.Y - this.PenWidth), (int)Math.Ceiling(item.Size.Width + this.PenWidth * 2), (int)Math.Ceiling(item.Size.Height + (this.PenWidth * 2)));
        }

        /// <summary>
        /// Draws a container as a header strip with rounded top corners. When expanded, the body is
        /// filled white first, and a rounded border and a header separator are drawn afterwards;
        /// when collapsed, only the outlined header is drawn.
        /// </summary>
        public void RenderContainer(Graphics graphics, SsisContainer container) {
            if(graphics == null) {
                throw new System.ArgumentNullException("graphics");
            }

            if(container == null) {
                throw new System.ArgumentNullException("container");
            }

            using(Brush brush = new SolidBrush(NodeBackgroundColor))
            using(Brush textBrush = new SolidBrush(Color.Black))
            using(Pen borderPen = new Pen(this.NodeBorderColor, this.PenWidth)) {
                Rectangle rectangle = this.GetItemRectangle(container);
                // Rounded up, so a fractional header height still covers the whole header.
                int headerHeight = (int)Math.Ceiling(container.HeaderHeight);

                if(container.IsExpanded) {
                    graphics.RenderRoundedRect(rectangle, (Pen)null, Brushes.White, true, false, this.CornerRadius, true);
                }

                // The radius can't exceed half the width; for example, width 30 with CornerRadius
                // 20 gives 15. It is kept at least 1 so that the arc rectangles keep a positive
                // size.
                int radius = Math.Min(this.CornerRadius, rectangle.Width / 2);

                if(radius <= 0) {
                    radius = 1;
                }

                Rectangle drawingRectangle = rectangle;
                if(!container.IsExpanded) {
                    // Collapsed headers are inset by one pixel so that their own border, drawn
                    // below, stays inside the clip.
                    drawingRectangle = drawingRectangle.ApplyPadding(new Padding(1));
                }

                // Trimming radius from the right and bottom leaves space for the top-right arc
                // box, which begins at drawingRectangle.Right and spans radius more.
                drawingRectangle = drawingRectangle.ApplyPadding(new Padding(0, 0, radius, radius));

                var arcTopLeft = new Rectangle(drawingRectangle.Left, drawingRectangle.Top, radius, radius);
                var arcTopRight = new Rectangle(drawingRectangle.Right, drawingRectangle.Top, radius, radius);

                using(var path = new GraphicsPath()) {
                    // The outline runs round the top-left corner (180° sweeping 90°) and across
                    // the top, then round the top-right corner (270° sweeping 90°). It comes back
                    // along the header's bottom line and then closes.
                    path.AddArc(arcTopLeft, 180f, 90f);
                    path.AddArc(arcTopRight, 270f, 90f);
                    // yDelta is applied to X here: collapsed headers inset that line by one pixel
                    // to match their padding, while expanded ones run edge to edge.
                    int yDelta = container.IsExpanded ? 0 : 1;
                    path.AddLine(new PointF(rectangle.Right - yDelta, rectangle.Top + headerHeight), new PointF(rectangle.Left + yDelta, rectangle.Top + headerHeight));
                    path.CloseFigure();

                    // Clipping to the item rectangle keeps the arcs and the stroke from spilling
                    // outside the box.
                    graphics.SetClip(rectangle);
                    if(!container.IsExpanded) {
                        // Only a collapsed header gets its own border; an expanded container's
                        // border is drawn whole further down.
                        graphics.DrawPath(borderPen, path);
                    }
                    graphics.FillPath(brush, path);
                    graphics.ResetClip();
                }

                if(container.IsExpanded) {
                    // Separator between the header and the body, inset by PenWidth at both ends.
                    graphics.DrawLine(borderPen, rectangle.Left + PenWidth, rectangle.Top + headerHeight, rectangle.Right - this.PenWidth, rectangle.Top + headerHeight);

                    graphics.RenderRoundedRect(rectangle, borderPen, brush, false, true, this.CornerRadius, true);
                }

                RectangleF textArea;


                // If the item has an icon, we'll draw it
                if(container.Icon != null) {
                    // The icon is centred in the header strip only; for example, a 40-pixel header
                    // puts it 4 pixels below the top.
                    float iconTopPaddingY = (headerHeight - PackageRenderer.IconSize) / 2.0f;
                    graphics.DrawImage(container.Icon, new Rectangle(ContainerIconPaddingLeft + rectangle.Left, (int)(iconTopPaddingY + rectangle.Top), IconSize, IconSize), new Rectangle(0, 0, container.Icon.Width, container.Icon.Height), GraphicsUnit.Pixel);

                    textArea = new RectangleF(rectangle.Left + ContainerIconTextPaddingLeft, rectangle.Top, rectangle.Width - ContainerIconTextPaddingTotal, headerHeight);
                }
                else {
                    // Without an icon, the title gets 5 pixels on each side within the header.
                    textArea = new RectangleF(rectangle.Left + 5, rectangle.Top, rectangle.Width - 10, headerHeight);
                }

                using(var sf = new StringFormat()) {
                    sf.Alignment = StringAlignment.Near;
                    sf.LineAlignment = StringAlignment.Center;
                    sf.Trimming = StringTrimming.EllipsisCharacter;

                    using(var font = new Font(this.Font.FontFamily, 8.0f)) {
                        graphics.DrawString(container.Name, font, textBrush, textArea, sf);
                    }
                }
            }
        }
    }
}
