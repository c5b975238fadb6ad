/*
 * Draws a list of SSIS package items into a white 32-bit bitmap with GDI+. Render moves every
 * item, and every level of container children, so the smallest top-level X and Y become zero. It
 * then sizes the bitmap to the furthest top-level edge plus the pen width and draws top-level
 * precedence constraints before all other items. Each item is handed to its own Accept method with
 * this renderer and the Graphics. The public Render* methods draw one node, container or path.
 * Item positions are changed in place, so the caller's items keep the shifted coordinates.
 */
namespace App
{
	using System;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using System.Drawing.Imaging;
	using System.Drawing.Text;
	using System.Linq;
	using System.Windows.Forms;
	using GarbeNix.Common.Enums;
	using GarbeNix.Common.Helper;
	using GarbeNix.Common.Providers.Ssis2012.Parser;
	using GarbeNix.UI.Helper;

	internal abstract class PackageRendererBase : IPackageRenderer
	{
		private const int IconSize = 32;
		private const int OuterPaddingX = 5;
		private const int IconToTextPaddingX = 5;
		private const int ContainerIconPaddingLeft = 8;
		private const int DefaultCornerRadius = 20;
		/// <summary>
		/// With a 32 px icon, node text starts 5 + 5 + 32 = 42 px from the left edge, and the text
		/// box is 42 + 5 = 47 px narrower than the node; the container values below give 45 and 50.
		/// </summary>
		private const int IconTextPaddingLeft = OuterPaddingX + IconToTextPaddingX + IconSize;
		private const int IconTextPaddingTotal = IconTextPaddingLeft + IconToTextPaddingX;
		private const int ContainerIconTextPaddingLeft = ContainerIconPaddingLeft + IconSize + IconToTextPaddingX;
		private const int ContainerIconTextPaddingTotal = ContainerIconTextPaddingLeft + IconToTextPaddingX;

		private Font font;

		[SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Owned by other scope.")]
		protected PackageRendererBase()
		{
			// The drawing methods here take only this font's family and draw text at 8 points.
			this.Font = new Font(SystemFonts.SmallCaptionFont.FontFamily, 9.0f);
			this.PenWidth = 1F;
			this.CornerRadius = DefaultCornerRadius;
			this.SuccessPathColor = Color.FromArgb(0, 128, 0);
			this.FailurePathColor = Color.FromArgb(128, 0, 0);
			this.CompletionPathColor = Color.FromArgb(0, 0, 128);
			this.NodeBackgroundColor = Color.FromArgb(240, 240, 240);
			this.NodeBorderColor = Color.FromArgb(128, 128, 128);
		}

		protected float PenWidth { get; private set; }

		public Font Font
		{
			get
			{
				return font;
			}

			set
			{
				this.font = value;
			}
		}

		protected int CornerRadius { get; set; }

		protected Color SuccessPathColor { get; set; }

		protected Color FailurePathColor { get; set; }

		protected Color CompletionPathColor { get; set; }

		protected Color NodeBackgroundColor { get; set; }

		protected Color NodeBorderColor { get; set; }

		/// <summary>
		/// The offset is applied to the given items and then recursively to each container's
		/// children, so nested items move with their parents.
		/// </summary>
		public static void ApplyOffsets(IList<SsisItem> items, float offsetX, float offsetY)
		{
			items.Each(x => x.Translate(offsetX, offsetY));
			items.OfType<SsisContainer>().Each(x => ApplyOffsets(x.Children, offsetX, offsetY));
		}

#pragma warning disable 618

		[SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Owned by other scope.")]
		public Image Render(IList<SsisItem> items)
		{
			// Min and Max below throw on an empty sequence, so an empty list yields a 1x1 bitmap
			// instead.
			if (!items.Any())
			{
				return new Bitmap(1, 1, PixelFormat.Format32bppArgb);
			}

			// Only top-level items set the origin; for items at X 100 and 250, the offset is -100
			// and they move to 0 and 150.
			var minimumX = items.Min(x => x.Position.X);
			var minimumY = items.Min(x => x.Position.Y);

			ApplyOffsets(items, -minimumX, -minimumY);

			var maximumX = items.Max(x => x.Position.X + x.Size.Width);
			var maximumY = items.Max(x => x.Position.Y + x.Size.Height);

			// GetItemRectangle widens each node by the pen width, so that is added before rounding
			// up; a right edge at 300.4 with a pen of 1 gives ceil(301.4) = 302 px.
			var width = (int)Math.Ceiling(maximumX + PenWidth);
			var height = (int)Math.Ceiling(maximumY + PenWidth);

			var image = new Bitmap(width, height, PixelFormat.Format32bppArgb);

			using (var graphics = Graphics.FromImage(image))
			{
				this.SetupGraphics(graphics);

				// Constraints are drawn before the other items, so node shapes paint over the ends
				// of their lines.
				graphics.Clear(Color.White);

				// Paths
				items.Where(x => x is SsisPrecedenceConstraint).Each(x => this.Render(graphics, x));

				// Items
				items.Where(x => !(x is SsisPrecedenceConstraint)).Each(x => this.Render(graphics, x));
			}

			return image;
		}

#pragma warning restore 618

		/// <summary>
		/// Called once per Render before anything is drawn; overriding it changes the quality
		/// settings for the whole image.
		/// </summary>
		public virtual void SetupGraphics(Graphics graphics)
		{
			if (graphics == null)
			{
				throw new ArgumentNullException("graphics");
			}

			graphics.InterpolationMode = InterpolationMode.Low;
			graphics.SmoothingMode = SmoothingMode.AntiAlias;
			graphics.PixelOffsetMode = PixelOffsetMode.None;
			graphics.CompositingQuality = CompositingQuality.HighSpeed;
			graphics.SmoothingMode = SmoothingMode.AntiAlias;
			graphics.TextRenderingHint = TextRenderingHint.AntiAlias;
		}

		private void Render(Graphics graphics, SsisItem item)
		{
			if (graphics == null)
			{
				throw new ArgumentNullException("graphics");
			}

			// The container itself is drawn before its children, so the children appear on top of
			// its body.
			item.Accept(this, graphics);

			// Children
			var container = item as SsisContainer;

			if (container != null && container.IsExpanded)
			{
				// Inside an expanded container, both precedence constraints and dataflow paths go
				// in the first pass and every other child in the second, so nodes cover path ends.
				container.Children.Where(x => x is SsisPrecedenceConstraint || x is SsisDataflowPath).Each(x => this.Render(graphics, x));
				container.Children.Where(x => !(x is SsisPrecedenceConstraint) && !(x is SsisDataflowPath)).Each(x => this.Render(graphics, x));
			}
		}

		public void RenderPrecedenceConstraint(Graphics graphics, SsisPrecedenceConstraint precedenceConstraint)
		{
			if (precedenceConstraint == null)
			{
				throw new ArgumentNullException("precedenceConstraint");
			}

			RenderPath(graphics, precedenceConstraint, this.GetPrecedenceConstraintColor(precedenceConstraint.ValueType));
		}

		/// <summary>
		/// Builds an arrowhead triangle with its tip at end and its base through start,
		/// perpendicular to the start-to-end direction and as wide as that distance. For start
		/// (0,0) and end (0,10), the angle is π/2 and the half-width is 5, giving the triangle
		/// (5,0), (0,10), (-5,0).
		/// </summary>
		private static void AddEndConnector(PointF start, PointF end, GraphicsPath path)
		{
			var angle = AngleFrom(end, start);
			var distance = DistanceFrom(end, start) / 2;

			var point2 = Project(start, angle - (Math.PI / 2), distance);
			var point3 = Project(start, angle + (Math.PI / 2), distance);

			path.AddPolygon(new[] { point2, end, point3 });
			path.CloseFigure();
		}

		private Color GetPrecedenceConstraintColor(SsisPrecedenceConstraintValueType operationType)
		{
			switch (operationType)
			{
				case SsisPrecedenceConstraintValueType.Failure:
					return this.FailurePathColor;

				case SsisPrecedenceConstraintValueType.Completion:
					return this.CompletionPathColor;

				// Any value other than Failure or Completion gets the success color.
				default: // Success.
					return this.SuccessPathColor;
			}
		}

		private Color GetDataFlowPathColor(SsisDataflowPath path)
		{
			// Error outputs use the failure color; all other dataflow paths use the success color.
			if (!path.IsErrorOutput)
			{
				return this.SuccessPathColor;
			}

			return this.FailurePathColor;
		}

		public void RenderDataflowPath(Graphics graphics, SsisDataflowPath dataflowPath)
		{
			RenderPath(graphics, dataflowPath, this.GetDataFlowPathColor(dataflowPath));
		}

		/// <summary>
		/// The segments are stroked with a fixed 2 px pen rather than PenWidth. The path is then
		/// reset and reused for the arrowhead, so the fill covers only the triangle and not any
		/// area enclosed by the segments.
		/// </summary>
		private static void RenderPath(Graphics graphics, SsisPath dataFlowPath, Color color)
		{
			using (var pen = new Pen(color, 2))
			using (Brush brush = new SolidBrush(color))
			using (var shape = new GraphicsPath())
			{
				// Segment
				dataFlowPath.Segments.Each(x => x.AddToPath(shape));

				graphics.DrawPath(pen, shape);

				// Connector
				shape.Reset();
				AddEndConnector(dataFlowPath.ConnectorStart, dataFlowPath.ConnectorEnd, shape);

				graphics.FillPath(brush, shape);
			}
		}

		/// <summary>
		/// Euclidean distance; (0,0) to (3,4) gives 5.
		/// </summary>
		public static float DistanceFrom(PointF point1, PointF point2)
		{
			var x = point2.X - point1.X;
			var y = point2.Y - point1.Y;

			return (float)Math.Sqrt((x * x) + (y * y));
		}

		/// <summary>
		/// Moves radius units from centerPoint at an angle in radians. Because GDI+ Y grows
		/// downward, positive angles turn clockwise on screen.
		/// </summary>
		public static PointF Project(PointF centerPoint, double angle, float radius)
		{
			var y = Math.Sin(angle);
			var x = Math.Cos(angle);

			return new PointF(centerPoint.X + (float)(radius * x), centerPoint.Y + (float)(radius * y));
		}

		/// <summary>
		/// Returns the direction from centerPoint to point in radians, in the range -π to π, as
		/// given by Atan2.
		/// </summary>
		public static float AngleFrom(PointF point, PointF centerPoint)
		{
			return (float)Math.Atan2(point.Y - centerPoint.Y, point.X - centerPoint.X);
		}

		public void RenderItem(Graphics graphics, SsisItem item)
		{
			if (graphics == null)
			{
				throw new ArgumentNullException("graphics");
			}

			if (item == null)
			{
				throw new ArgumentNullException("item");
			}

			using (Brush fillBrush = new SolidBrush(this.NodeBackgroundColor))
			using (Brush textBrush = new SolidBrush(Color.Black))
			using (var pen = new Pen(this.NodeBorderColor, this.PenWidth))
			{
				var rectangle = this.GetItemRectangle(item);

				// Shape
				graphics.RenderRoundedRect(rectangle, pen, fillBrush, true, true, this.CornerRadius, true);

				RectangleF textRectangle;

				// Icon
				if (item.Icon != null)
				{
					// Centers the icon vertically; a 40 px tall rectangle gives (40 - 32) / 2 = 4
					// px from the top.
					var iconY = (rectangle.Height - IconSize) / 2F;

					graphics.DrawImage(
						item.Icon,
						new Rectangle(OuterPaddingX + rectangle.Left, (int)(iconY + rectangle.Top), IconSize, IconSize),
						new Rectangle(0, 0, item.Icon.Width, item.Icon.Height),
						GraphicsUnit.Pixel);

					// The text box spans the full node height so that LineAlignment.Center centers
					// the text vertically.
					textRectangle = new RectangleF(rectangle.Left + IconTextPaddingLeft, rectangle.Top, rectangle.Width - IconTextPaddingTotal, rectangle.Height);
				}
				else
				{
					textRectangle = new RectangleF(rectangle.Left + OuterPaddingX, rectangle.Top, rectangle.Width - (OuterPaddingX * 2), rectangle.Height);
				}

				// Text
				using (var format = new StringFormat())
				{
					format.Alignment = StringAlignment.Near;
					format.LineAlignment = StringAlignment.Center;
					format.Trimming = StringTrimming.EllipsisCharacter;

					using (var font = new Font(this.Font.FontFamily, 8.0f))
					{
						graphics.DrawString(item.Name, font, textBrush, textRectangle, format);
					}
				}
			}
		}

		/// <summary>
		/// Grows the item's bounds by the pen width on every side, truncating the corner. Position
		/// (10,20) with size 100x40 and pen 1 gives (9, 19, 102, 42).
		/// </summary>
		private Rectangle GetItemRectangle(SsisItem item)
		{
			return new Rectangle((int)(item.Position.X - this.PenWidth), (int)(item.Position.Y - this.PenWidth), (int)Math.Ceiling(item.Size.Width + (this.PenWidth * 2)), (int)Math.Ceiling(item.Size.Height + (this.PenWidth * 2)));
		}

		public void RenderContainer(Graphics graphics, SsisContainer container)
		{
			if (graphics == null)
			{
				throw new ArgumentNullException("graphics");
			}

			if (container == null)
			{
				throw new ArgumentNullException("container");
			}

			using (Brush fillBrush = new SolidBrush(this.NodeBackgroundColor))
			using (Brush textBrush = new SolidBrush(Color.Black))
			using (var pen = new Pen(this.NodeBorderColor, this.PenWidth))
			{
				var rectangle = this.GetItemRectangle(container);
				// Header height is rounded up to whole pixels and is used for the header shape,
				// divider, icon and text box.
				var headerHeight = (int)Math.Ceiling(container.HeaderHeight);

				if (container.IsExpanded)
				{
					// An expanded container is first painted with a white brush and no pen.
					graphics.RenderRoundedRect(rectangle, null, Brushes.White, true, false, this.CornerRadius, true);
				}

				// The corner radius is capped at half the width and raised to at least 1. A width
				// of 30 gives 15, and a zero width gives 1.
				var radiusAfterPadding = Math.Min(this.CornerRadius, rectangle.Width / 2);

				if (radiusAfterPadding <= 0)
				{
					radiusAfterPadding = 1;
				}

				var bounds = rectangle;

				if (!container.IsExpanded)
				{
					bounds = bounds.ApplyPadding(new Padding(1));
				}

				bounds = bounds.ApplyPadding(new Padding(0, 0, radiusAfterPadding, radiusAfterPadding));

				// rect1 and rect2 are the squares for the top-left and top-right corner arcs, both
				// radiusAfterPadding wide; rect2 begins at bounds.Right.
				var rect1 = new Rectangle(bounds.Left, bounds.Top, radiusAfterPadding, radiusAfterPadding);
				var rect2 = new Rectangle(bounds.Right, bounds.Top, radiusAfterPadding, radiusAfterPadding);

				const float TopArcAngle = 180F;
				const float BottomArcAngle = TopArcAngle + 90;

				RectangleF textRectangle;

				using (var shape = new GraphicsPath())
				{
					// Title arc.
					shape.AddArc(rect1, TopArcAngle, 90F);
					// The first arc sweeps 180° to 270° in the left square, and the second sweeps
					// 270° to 360° in the right square. The line along the bottom of the header
					// then closes the rounded-top header shape.
					shape.AddArc(rect2, BottomArcAngle, 90F);

					// A collapsed container's header line is drawn one pixel in from each side,
					// matching the one-pixel padding applied above.
					var lineOffset = container.IsExpanded ? 0 : 1;

					shape.AddLine(new PointF(rectangle.Right - lineOffset, rectangle.Top + headerHeight), new PointF(rectangle.Left + lineOffset, rectangle.Top + headerHeight));
					shape.CloseFigure();

					// Clipping to the item rectangle keeps the header fill and outline inside the
					// container's bounds; it is cleared right after.
					graphics.SetClip(rectangle);

					if (!container.IsExpanded)
					{
						// Only a collapsed container outlines its header shape here; an expanded
						// one gets its divider and border in the block below. The fill that
						// follows paints over the inner half of that outline.
						graphics.DrawPath(pen, shape);
					}

					graphics.FillPath(fillBrush, shape);

					graphics.ResetClip();
				}

				if (container.IsExpanded)
				{
					// Header divider
					graphics.DrawLine(pen, rectangle.Left + this.PenWidth, rectangle.Top + headerHeight, rectangle.Right - this.PenWidth, rectangle.Top + headerHeight);

					// Rect without title
					graphics.RenderRoundedRect(rectangle, pen, fillBrush, false, true, this.CornerRadius, true);
				}

				// Icon
				if (container.Icon != null)
				{
					// The icon is centered in the header, not the whole container, so it stays in
					// place when the container is expanded.
					var iconY = (headerHeight - IconSize) / 2F;

					// Icon, aligned to the left.
					graphics.DrawImage(
						container.Icon,
						new Rectangle(ContainerIconPaddingLeft + rectangle.Left, (int)(iconY + rectangle.Top), IconSize, IconSize),
						new Rectangle(0, 0, container.Icon.Width, container.Icon.Height),
						GraphicsUnit.Pixel);

					// The text box is only as tall as the header, so the name is centered in the
					// header strip.
					textRectangle = new RectangleF(rectangle.Left + ContainerIconTextPaddingLeft, rectangle.Top, rectangle.Width - ContainerIconTextPaddingTotal, headerHeight);
				}
				else
				{
					textRectangle = new RectangleF(rectangle.Left + OuterPaddingX, rectangle.Top, rectangle.Width - (OuterPaddingX * 2), headerHeight);
				}

				// Text
				using (var format = new StringFormat())
				{
					format.Alignment = StringAlignment.Near;
					format.LineAlignment = StringAlignment.Center;
					format.Trimming = StringTrimming.EllipsisCharacter;

					// A new 8-point font is created and disposed for each name drawn.
					using (var font = new Font(this.Font.FontFamily, 8.0f))
					{
						graphics.DrawString(container.Name, font, textBrush, textRectangle, format);
					}
				}
			}
		}
	}
}
