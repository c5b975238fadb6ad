using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Helper;
using SSIS2008Provider.Parser;
using Font = System.Drawing.Font;

namespace PackageCrypto
{
	/// <summary>
	///     A base class for drawing packges.
	/// </summary>
	internal abstract class PackageItemRenderer : IPackageRenderer
	{
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Owned by other scope.")]
		protected PackageItemRenderer()
		{
			Font = new Font(SystemFonts.SmallCaptionFont.FontFamily, 9);
			PenWidth = 1f;
			CornerRadius = DefaultCornerRadius;
			SuccessPathColor = Color.FromArgb(0, 0x80, 0);
			FailurePathColor = Color.FromArgb(0x80, 0, 0);
			CompletionPathColor = Color.FromArgb(0, 0, 0x80);
			NodeBackgroundColor = Color.FromArgb(0xf0, 0xf0, 0xf0);
			NodeBorderColor = Color.FromArgb(0x80, 0x80, 0x80);
		}

		/// <summary>
		///     Gets the pen width.
		/// </summary>
		protected float PenWidth { get; private set; }

		/// <summary>
		///     Gets or sets the font.
		/// </summary>
		///
		/// <value>
		///     The font.
		/// </value>
		public Font Font { get; set; }

		/// <summary>
		///     Gets or sets the corner radius.
		/// </summary>
		///
		/// <value>
		///     The corner radius.
		/// </value>
		protected int CornerRadius { get; set; }

		/// <summary>
		///     Gets or sets the color of the success path.
		/// </summary>
		///
		/// <value>
		///     The color of the success path.
		/// </value>
		protected Color SuccessPathColor { get; set; }

		/// <summary>
		///     Gets or sets the color of the failure path.
		/// </summary>
		///
		/// <value>
		///     The color of the failure path.
		/// </value>
		protected Color FailurePathColor { get; set; }

		/// <summary>
		///     Gets or sets the color of the completion path.
		/// </summary>
		///
		/// <value>
		///     The color of the completion path.
		/// </value>
		protected Color CompletionPathColor { get; set; }

		/// <summary>
		///     Gets or sets the color of the node background.
		/// </summary>
		///
		/// <value>
		///     The color of the node background.
		/// </value>
		protected Color NodeBackgroundColor { get; set; }

		/// <summary>
		///     Gets or sets the color of the node border.
		/// </summary>
		///
		/// <value>
		///     The color of the node border.
		/// </value>
		protected Color NodeBorderColor { get; set; }

		/// <summary>
		///     Translates the specified items by <paramref name="offsetX" /> and <paramref name="offsetY" />.
		/// </summary>
		public static void ApplyOffsets(IList<SsisItem> items, float offsetX, float offsetY)
		{
			// Translates every item, then recurses into containers so nested children move by the
			// same amount.
			items.Each(x => x.Translate(offsetX, offsetY));
			items.OfType<SsisContainer>().Each(x => ApplyOffsets(x.Children, offsetX, offsetY));
		}

		/// <summary>
		///     Renders the specified items.
		/// </summary>
		///
		/// <param name="items"> The items to render. </param>
		///
		/// <returns>
		///     The rendered bitmap.
		/// </returns>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Owned by other scope.")]
		public Image Render(IList<SsisItem> items)
		{
			// An empty list still yields a 1x1 image so callers never receive null or hit Min/Max
			// on an empty sequence, which would throw.
			if(!items.Any())
			{
				return new Bitmap(1, 1, PixelFormat.Format32bppArgb);
			}

			// Only top-level items set the origin; children of containers are assumed to lie
			// inside their container's bounds.
			var offsetX = items.Min(x => x.Position.X);
			var offsetY = items.Min(x => x.Position.Y);
			// Shifts the whole tree so the top-left item lands at the origin; mutates the items
			// themselves, so a second Render on the same list finds the offset already zero.
			ApplyOffsets(items, -offsetX, -offsetY);

			var width = items.Max(x => x.Position.X + x.Size.Width);
			var height = items.Max(x => x.Position.Y + x.Size.Height);

			// The pen width is added because borders are drawn PenWidth outside each item; e.g. a
			// right edge at 199.5 with pen 1 gives a 201-pixel-wide image.
			var imageWidth = (int)Math.Ceiling(width + PenWidth);
			var imageHeight = (int)Math.Ceiling(height + PenWidth);
			var image = new Bitmap(imageWidth, imageHeight, PixelFormat.Format32bppArgb);
			using (var graphics = Graphics.FromImage(image))
			{
				SetupGraphics(graphics);
				graphics.Clear(Color.White);
				// Constraints are drawn first so task boxes paint over the line ends and
				// arrowheads that reach under them.
				items.Where(x => x is SsisPrecedenceConstraint).Each(x => Render(graphics, x));
				items.Where(x => !(x is SsisPrecedenceConstraint)).Each(x => Render(graphics, x));
			}

			return image;
		}

		/// <summary>
		///     Setup the graphics with quality.
		/// </summary>
		public virtual void SetupGraphics(Graphics graphics)
		{
			if(graphics == null)
			{
				throw new ArgumentNullException("graphics");
			}

			graphics.InterpolationMode = InterpolationMode.Low;
			graphics.SmoothingMode = SmoothingMode.AntiAlias;
			graphics.PixelOffsetMode = PixelOffsetMode.None;
			graphics.CompositingQuality = CompositingQuality.HighSpeed;
			graphics.SmoothingMode = SmoothingMode.AntiAlias;
			graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
		}

		/// <summary>
		///     Renders the specified item.
		/// </summary>
		///
		/// <param name="graphics"> The graphics context to draw onto. </param>
		/// <param name="item">     The item to render. </param>
		private void Render(Graphics graphics, SsisItem item)
		{
			if(graphics == null)
			{
				throw new ArgumentNullException("graphics");
			}

			item.Accept(this, graphics);
			var container = item as SsisContainer; 
			if(container != null && container.IsExpanded)
			{
				// Inside an expanded container both constraints and dataflow paths go first, for
				// the same overlap reason; collapsed containers draw no children at all.
				container.Children.Where(x => x is SsisPrecedenceConstraint || x is SsisDataflowPath).Each(x => Render(graphics, x));
				container.Children.Where(x => !(x is SsisPrecedenceConstraint) && !(x is SsisDataflowPath)).Each(x => Render(graphics, x));
			}
		}

		/// <summary>
		///     Renders a precedence constraint onto the specified graphics.
		/// </summary>
		///
		/// <param name="graphics">             The graphics context to draw onto. </param>
		/// <param name="precedenceConstraint"> The precedence constraint to render. </param>
		public void RenderPrecedenceConstraint(Graphics graphics, SsisPrecedenceConstraint precedenceConstraint)
		{
			if(precedenceConstraint == null)
			{
				throw new ArgumentNullException("precedenceConstraint");
			}

			RenderPath(graphics, precedenceConstraint, GetPrecedenceConstraintColor(precedenceConstraint.ValueType));
		}

		/// <summary>
		///     Adds the end connector.
		/// </summary>
		/// <param name="start"> The start. </param>
		/// <param name="end"> The end. </param>
		/// <param name="path"> The path. </param>
		private static void AddEndConnector(PointF start, PointF end, GraphicsPath path)
		{
			// Builds a triangle arrowhead: the base runs through start, perpendicular to the
			// start-end line, with half-width equal to half the start-end distance, and the tip at
			// end. For start (0,0) and end (0,10) the base corners are (5,0) and (-5,0).
			var angle = AngleFrom(end, start);
			// If start and end coincide the length is zero and the triangle degenerates to a
			// point.
			var length = DistanceFrom(end, start) / 2;
			var rightPoint = Project(start, angle - (Math.PI / 2), length);
			var leftPoint = Project(start, angle + (Math.PI / 2), length);
			path.AddPolygon(new[] { rightPoint, end, leftPoint });
			path.CloseFigure();
		}

		/// <summary>
		///     Get precedence constraint color for this renderer.
		/// </summary>
		/// <param name="operationType">Settings for this path.</param>
		/// <returns></returns>
		private Color GetPrecedenceConstraintColor(SsisPrecedenceConstraintValueType operationType)
		{
			switch(operationType)
			{
				case SsisPrecedenceConstraintValueType.Failure:
					return FailurePathColor;
				case SsisPrecedenceConstraintValueType.Completion:
					return CompletionPathColor;
				// Any value other than Failure or Completion, including unknown ones, is drawn as
				// success.
				default:
					return SuccessPathColor;
			}
		}

		/// <summary>
		///     Gets the data flow path color.
		/// </summary>
		/// <param name="path">The Path.</param>
		/// <returns></returns>
		private Color GetDataFlowPathColor(SsisDataflowPath path)
		{
			// Dataflow paths have only two colours: error outputs use the failure colour, all
			// others the success colour.
			return path.IsErrorOutput ? FailurePathColor : SuccessPathColor;
		}

		/// <summary>
		///     Renders a dataflow path onto the specified graphics.
		/// </summary>
		/// <param name="graphics"> The graphics context to draw onto. </param>
		/// <param name="dataflowPath"> The dataflow path to render. </param>
		public void RenderDataflowPath(Graphics graphics, SsisDataflowPath dataflowPath)
		{
			RenderPath(graphics, dataflowPath, GetDataFlowPathColor(dataflowPath));
		}

		/// <summary>
		///     Renders a generic path onto the specified graphics.
		/// </summary>
		/// <param name="graphics"> The graphics context to draw onto. </param>
		/// <param name="dataFlowPath"> The path to render. </param>
		/// <param name="color"> The color of the path. </param>
		private static void RenderPath(Graphics graphics, SsisPath dataFlowPath, Color color)
		{
			// The line pen is fixed at width 2 regardless of PenWidth.
			using(var pen = new Pen(color, 2))
			using(Brush brush = new SolidBrush(color))
			using(var connectionPath = new GraphicsPath())
			{
				dataFlowPath.Segments.Each(x => x.AddToPath(connectionPath));
				graphics.DrawPath(pen, connectionPath);

				// The same path object is reused for the arrowhead; Reset clears the line segments
				// so they are not filled.
				connectionPath.Reset();
				AddEndConnector(dataFlowPath.ConnectorStart, dataFlowPath.ConnectorEnd, connectionPath);
				graphics.FillPath(brush, connectionPath);
			}
		}

		public static float DistanceFrom(PointF point1, PointF point2)
		{
			var xDistance = point2.X - point1.X;
			var yDistance = point2.Y - point1.Y;
			return (float)Math.Sqrt((xDistance * xDistance) + (yDistance * yDistance));
		}

		public static PointF Project(PointF centerPoint, double angle, float radius)
		{
			// Angle is in radians measured by Atan2, so with screen coordinates (y down) positive
			// angles turn clockwise.
			var s = Math.Sin(angle);
			var c = Math.Cos(angle);
			return new PointF(centerPoint.X + (float)(radius * c), centerPoint.Y + (float)(radius * s));
		}

		public static float AngleFrom(PointF point, PointF centerPoint)
		{
			// Returns the angle of point as seen from centerPoint, in radians within [-π, π].
			return (float)Math.Atan2(point.Y - centerPoint.Y, point.X - centerPoint.X);
		}

		/// <summary>
		///     Renders the specified item as a basic node.
		/// </summary>
		///
		/// <param name="graphics"> The graphics. </param>
		/// <param name="item">     The item to render. </param>
		public void RenderItem(Graphics graphics, SsisItem item)
		{
			if(graphics == null)
			{
				throw new ArgumentNullException("graphics");
			}

			if(item == null)
			{
				throw new ArgumentNullException("item");
			}

			using(Brush backgroundBrush = new SolidBrush(NodeBackgroundColor))
			using(Brush foregroundBrush = new SolidBrush(Color.Black))
			using(var borderPen = new Pen(NodeBorderColor, PenWidth))
			{
				var itemRectangle = GetItemRectangle(item);
				GraphicsHelper.RenderRoundedRect(graphics, itemRectangle, borderPen, backgroundBrush, true, true, CornerRadius, true);
				RectangleF textBounds;
				if(item.Icon != null)
				{
					// Centres the icon vertically in the box; a box shorter than IconSize gives a
					// negative offset and the icon overflows upward.
					var iconYOffset = (itemRectangle.Height - IconSize) / 2f;
					graphics.DrawImage(item.Icon, new Rectangle(OuterPaddingX + itemRectangle.Left, (int)(iconYOffset + itemRectangle.Top), IconSize, IconSize), new Rectangle(0, 0, item.Icon.Width, item.Icon.Height), GraphicsUnit.Pixel);
					// Text starts after the left padding, the icon and the icon-to-text gap (5 +
					// 32 + 5 = 42), and leaves 5 on the right, giving a 47-pixel reduction in
					// width.
					textBounds = new RectangleF(itemRectangle.Left + IconTextPaddingLeft, itemRectangle.Top, itemRectangle.Width - IconTextPaddingTotal, itemRectangle.Height);
				}
				else
				{
					textBounds = new RectangleF(itemRectangle.Left + OuterPaddingX, itemRectangle.Top, itemRectangle.Width - (2 * OuterPaddingX), itemRectangle.Height);
				}

				using(var centerNearStringFormat = new StringFormat())
				{
					centerNearStringFormat.Alignment = StringAlignment.Near;
					centerNearStringFormat.LineAlignment = StringAlignment.Center;
					centerNearStringFormat.Trimming = StringTrimming.EllipsisCharacter;
					using(var taskFont = new Font(Font.FontFamily, 8))
					{
						graphics.DrawString(item.Name, taskFont, foregroundBrush, textBounds, centerNearStringFormat);
					}
				}
			}
		}

		private Rectangle GetItemRectangle(SsisItem item)
		{
			// The rectangle grows by PenWidth on every side so the border is drawn outside the
			// item's nominal size; X and Y truncate while width and height round up.
			return new Rectangle(
				(int)(item.Position.X - PenWidth),
				(int)(item.Position.Y - PenWidth),
				(int)Math.Ceiling(item.Size.Width + (PenWidth * 2)),
				(int)Math.Ceiling(item.Size.Height + (PenWidth * 2)));
		}

		/// <summary>
		///     Renders the specified container.
		/// </summary>
		///
		/// <param name="graphics">  The graphics context to draw onto. </param>
		/// <param name="container"> The container. </param>
		public void RenderContainer(Graphics graphics, SsisContainer container)
		{
			if(graphics == null)
			{
				throw new ArgumentNullException("graphics");
			}

			if(container == null)
			{
				throw new ArgumentNullException("container");
			}

			using(Brush backgroundBrush = new SolidBrush(NodeBackgroundColor))
			using(Brush foregroundBrush = new SolidBrush(Color.Black))
			using(var borderPen = new Pen(NodeBorderColor, PenWidth))
			{
				var itemRectangle = GetItemRectangle(container);
				var headerHeight = (int)Math.Ceiling(container.HeaderHeight);
				if(container.IsExpanded)
				{
					// Expanded containers first get a white body fill with no border, so the
					// header and outline can be drawn on top.
					GraphicsHelper.RenderRoundedRect(graphics, itemRectangle, null, System.Drawing.Brushes.White, true, false, CornerRadius, true);
				}

				// Each corner arc may not exceed half the width, and must be at least 1 because
				// AddArc needs a non-empty rectangle.
				var drawableCornerRadius = Math.Min(CornerRadius, itemRectangle.Width / 2);
				if(drawableCornerRadius <= 0)
				{
					drawableCornerRadius = 1;
				}

				Rectangle metricsRectangle = itemRectangle;
				if(!container.IsExpanded)
				{
					// Collapsed containers draw their header outline with the border pen, so the
					// header is inset by one pixel to keep that outline inside the rectangle.
					metricsRectangle = metricsRectangle.ApplyPadding(new Padding(1));
				}

				// Shrinking the right and bottom by the corner size puts the top-right arc
				// rectangle flush with the right edge.
				metricsRectangle = metricsRectangle.ApplyPadding(new Padding(0, 0, drawableCornerRadius, drawableCornerRadius));
				var topLeftCorner = new Rectangle(metricsRectangle.Left, metricsRectangle.Top, drawableCornerRadius, drawableCornerRadius);
				var topRightCorner = new Rectangle(metricsRectangle.Right, metricsRectangle.Top, drawableCornerRadius, drawableCornerRadius);

				RectangleF textBounds;
				using(var backgroundPath = new GraphicsPath())
				{
					// The two arcs plus the line along the header's bottom edge make a header
					// shape with rounded top corners and a straight bottom.
					backgroundPath.AddArc(topLeftCorner, 180, 90);
					backgroundPath.AddArc(topRightCorner, 270, 90);
					int leftRightPadding = container.IsExpanded ? 0 : 1;
					backgroundPath.AddLine(
						new PointF(itemRectangle.Right - leftRightPadding, itemRectangle.Top + headerHeight),
						new PointF(itemRectangle.Left + leftRightPadding, itemRectangle.Top + headerHeight));

					backgroundPath.CloseFigure();

					// Clipping keeps the header's fill and outline inside the item rectangle even
					// if the arcs or the header height exceed it.
					graphics.SetClip(itemRectangle);
					if(!container.IsExpanded)
					{
						graphics.DrawPath(borderPen, backgroundPath);
					}

					graphics.FillPath(backgroundBrush, backgroundPath);
					graphics.ResetClip();
				}

				if(container.IsExpanded)
				{
					// The divider between header and body is inset by PenWidth at both ends so it
					// does not cross the rounded border drawn next.
					graphics.DrawLine(borderPen, itemRectangle.Left + PenWidth, itemRectangle.Top + headerHeight, itemRectangle.Right - PenWidth, itemRectangle.Top + headerHeight);
					GraphicsHelper.RenderRoundedRect(graphics, itemRectangle, borderPen, backgroundBrush, false, true, CornerRadius, true);
				}

				if(container.Icon != null)
				{
					// The container icon is centred within the header only, not the whole
					// container height.
					var iconYOffset = (headerHeight - IconSize) / 2f;
					graphics.DrawImage(container.Icon, new Rectangle(ContainerIconPaddingLeft + itemRectangle.Left, (int)(iconYOffset + itemRectangle.Top), IconSize, IconSize), new Rectangle(0, 0, container.Icon.Width, container.Icon.Height), GraphicsUnit.Pixel);
					textBounds = new RectangleF(itemRectangle.Left + ContainerIconTextPaddingLeft, itemRectangle.Top, itemRectangle.Width - ContainerIconTextPaddingTotal, headerHeight);
				}
				else
				{
					textBounds = new RectangleF(itemRectangle.Left + OuterPaddingX, itemRectangle.Top, itemRectangle.Width - (2 * OuterPaddingX), headerHeight);
				}

				using(var centerNearStringFormat = new StringFormat())
				{
					centerNearStringFormat.Alignment = StringAlignment.Near;
					centerNearStringFormat.LineAlignment = StringAlignment.Center;
					centerNearStringFormat.Trimming = StringTrimming.EllipsisCharacter;
					using(var containerFont = new Font(Font.FontFamily, 8))
					{
						graphics.DrawString(container.Name, containerFont, foregroundBrush, textBounds, centerNearStringFormat);
					}
				}
			}
		}

		private const int IconSize = 0x20;
		private const int OuterPaddingX = 5;
		private const int IconToTextPaddingX = 5;
		private const int ContainerIconPaddingLeft = 8;
		private const int DefaultCornerRadius = 20;
		/// <summary>
		/// 32 + 5 + 5 = 42 pixels from the box's left edge to the text.
		/// </summary>
		private const int IconTextPaddingLeft = ((IconSize + OuterPaddingX) + IconToTextPaddingX);
		private const int IconTextPaddingTotal = IconTextPaddingLeft + OuterPaddingX;
		/// <summary>
		/// 32 + 8 + 5 = 45 pixels from the container's left edge to the header text.
		/// </summary>
		private const int ContainerIconTextPaddingLeft = IconSize + ContainerIconPaddingLeft + IconToTextPaddingX;
		private const int ContainerIconTextPaddingTotal = ContainerIconTextPaddingLeft + OuterPaddingX;
	}
}
