/*
 * Draws a logo into any GDI+ Graphics by scaling shapes defined on a fixed 591 by 671 design grid.
 * The logo is a head circle, two curved bands and seven thin spark wedges. The main DrawLogo picks
 * one scale factor and offset, then builds a spark path and a body path by mapping every design
 * point through the same translate function. An optional shadow, made from a copy of both paths,
 * is filled first, then the sparks, then the body on top. The caller's SmoothingMode is switched
 * to antialiasing for the drawing and put back at the end.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;

namespace GarbeNix.UI.Branding
{
	public static class GarbeNixLogo
	{
		/// <summary>
		/// Control points of one cubic Bezier. It shares its endpoints (101,268) and (492,268) with
		/// ArmsTopPoints, so the two curves enclose a band that dips below the endpoints.
		/// </summary>
		private static readonly PointF[] ArmsBottomPoints = new PointF[]
		{
			new PointF(101, 268),
			new PointF(126, 528),
			new PointF(467, 528),
			new PointF(492, 268),
		};

		private static readonly PointF[] ArmsTopPoints = new PointF[]
		{
			new PointF(101, 268),
			new PointF(166, 418),
			new PointF(427, 418),
			new PointF(492, 268),
		};

		private static readonly Color BodyColor = Color.FromArgb(43, 25, 102);
		/// <summary>
		/// Design-space extent that every hard-coded point falls inside; DrawLogo derives its scale
		/// factor from it.
		/// </summary>
		private static readonly RectangleF BoundingBox = new RectangleF(0, 0, 591, 671);
		private static readonly RectangleF HeadBox = new RectangleF(251, 272, 92, 92);

		/// <summary>
		/// Same scheme as the arms, but the endpoints sit on the bottom edge at y=670 and the
		/// control points lie above them, so this band arches upward.
		/// </summary>
		private static readonly PointF[] LegBottomPoints = new PointF[]
		{
			new PointF(101, 670),
			new PointF(126, 405),
			new PointF(467, 405),
			new PointF(492, 670),
		};

		private static readonly PointF[] LegTopPoints = new PointF[]
		{
			new PointF(101, 670),
			new PointF(166, 510),
			new PointF(427, 510),
			new PointF(492, 670),
		};

		/// <summary>
		/// Each spark is a quadrilateral with two outer corners close together and two inner
		/// corners close together near the head box, which gives a thin wedge.
		/// </summary>
		private static readonly PointF[] Spark1Points = new PointF[]
		{
			new PointF(0, 206),
			new PointF(7, 189),
			new PointF(252, 307),
			new PointF(252, 309),
		};

		private static readonly PointF[] Spark2Points = new PointF[]
		{
			new PointF(49, 119),
			new PointF(66, 99),
			new PointF(259, 291),
			new PointF(257, 294),
		};

		private static readonly PointF[] Spark3Points = new PointF[]
		{
			new PointF(152, 34),
			new PointF(173, 25),
			new PointF(275, 278),
			new PointF(272, 280),
		};

		private static readonly PointF[] Spark4Points = new PointF[]
		{
			new PointF(283, 0),
			new PointF(306, 0),
			new PointF(297, 273),
			new PointF(293, 273),
		};

		private static readonly PointF[] Spark5Points = new PointF[]
		{
			new PointF(417, 25),
			new PointF(438, 34),
			new PointF(319, 280),
			new PointF(315, 278),
		};

		private static readonly PointF[] Spark6Points = new PointF[]
		{
			new PointF(525, 99),
			new PointF(542, 119),
			new PointF(334, 294),
			new PointF(332, 291),
		};

		private static readonly PointF[] Spark7Points = new PointF[]
		{
			new PointF(584, 189),
			new PointF(590, 206),
			new PointF(340, 309),
			new PointF(340, 307),
		};

		private static readonly Color SparkColor = Color.FromArgb(216, 178, 41);

		/// <summary>
		/// Order in which AddSparkPoints adds the spark figures.
		/// </summary>
		private static readonly PointF[][] SparkPoints = new[]
		{
			Spark1Points,
			Spark2Points,
			Spark3Points,
			Spark4Points,
			Spark5Points,
			Spark6Points,
			Spark7Points,
		};

		/// <summary>
		/// Uses the default colours and no shadow; alpha must be 0 to 255 because Color.FromArgb
		/// rejects other values.
		/// </summary>
		public static void DrawLogo(Graphics graphics, Size logoSize, Point location, int alpha)
		{
			DrawLogo(graphics, logoSize, location, alpha, false, BodyColor, SparkColor);
		}

		public static void DrawLogo(Graphics graphics, Size logoSize, Point location, int alpha, bool withShadow)
		{
			DrawLogo(graphics, logoSize, location, alpha, withShadow, BodyColor, SparkColor);
		}

		/// <summary>
		/// location is the top-left of the target box; the logo keeps the design aspect, is fitted
		/// to one side of the box and is centred along the other.
		/// </summary>
		public static void DrawLogo(
			Graphics graphics,
			Size logoSize,
			Point location,
			int alpha,
			bool withShadow,
			Color bodyColor,
			Color sparkColor)
		{
			if (graphics == null) throw new ArgumentNullException("graphics");

			// Saved so the caller's setting can be restored after drawing.
			var oldSmoothingMode = graphics.SmoothingMode;
			graphics.SmoothingMode = SmoothingMode.AntiAlias;

			float factor;
			float offsetY;
			float offsetX;
			// Example: a 200x400 box gives factor 200/591 ≈ 0.338 and height ≈ 227.1, so offsetY ≈
			// 86.4 + location.Y and the logo is centred vertically.
			if (logoSize.Width < logoSize.Height)
			{
				factor = logoSize.Width/BoundingBox.Width;
				var height = factor*BoundingBox.Height;
				offsetX = location.X;
				offsetY = (logoSize.Height - height)/2 + location.Y;
			}
			else
			{
				// Example: a 400x200 box gives factor 200/671 ≈ 0.298 and width ≈ 176.2, so
				// offsetX ≈ 111.9 + location.X and the logo is centred horizontally.
				factor = logoSize.Height/BoundingBox.Height;
				var width = factor*BoundingBox.Width;
				offsetX = (logoSize.Width - width)/2 + location.X;
				offsetY = location.Y;
			}

			// Maps a design point to (offsetX + x*factor, offsetY + y*factor); it closes over the
			// values chosen above, so every path uses the same mapping.
			Func<PointF[], PointF[]> translate =
				points => points.Select(pt => new PointF(offsetX + (pt.X*factor), offsetY + (pt.Y*factor))).ToArray();
			using (var sparkPath = new GraphicsPath())
			using (var bodyPath = new GraphicsPath())
			{
				AddSparkPoints(sparkPath, translate);
				AddBodyPoints(bodyPath, translate, factor, offsetY, offsetX);
				if (withShadow)
				{
					// Cloning keeps the later Transform calls from moving bodyPath; the sparks are
					// appended so the shadow covers both shapes.
					using (GraphicsPath shadowPath = (GraphicsPath)bodyPath.Clone())
					{
						AddSparkPoints(shadowPath, translate);

						// Shadow opacity is 18/255 of the requested alpha, so alpha 255 gives 18
						// and alpha 128 gives 9.
						using (Brush shadowBrush = new SolidBrush(Color.FromArgb((int)(18.0 * alpha / 255.0), Color.Black))
							)
						{
							// Each pass shifts the path one more design unit right and down, then
							// fills it. The seven copies sit 1 to 7 units off, and where they
							// overlap the translucent fills stack darker.
							for (var i = 0; i < 7; ++i)
							{
								using (Matrix transform = new Matrix(1, 0, 0, 1, factor, factor))
								{
									shadowPath.Transform(transform);
								}

								graphics.FillPath(shadowBrush, shadowPath);
							}
						}
					}
				}

				// Sparks are filled before the body, so the head covers the inner ends of the
				// wedges that reach into its box.
				using (SolidBrush sparkBrush = new SolidBrush(Color.FromArgb(alpha, sparkColor)))
				using (SolidBrush bodyBrush = new SolidBrush(Color.FromArgb(alpha, bodyColor)))
				{
					graphics.FillPath(sparkBrush, sparkPath);
					graphics.FillPath(bodyBrush, bodyPath);
				}
			}

			graphics.SmoothingMode = oldSmoothingMode;
		}

		/// <summary>
		/// Adds three figures: the head ellipse, the leg band and the arms band. In each band the
		/// path draws a straight line from the first curve's end to the second curve's start, and
		/// CloseFigure adds the last line; both lines lie along the shared baseline, so the filled
		/// region is the area between the two arcs.
		/// </summary>
		private static void AddBodyPoints(
			GraphicsPath bodyPath,
			Func<PointF[], PointF[]> translate,
			float factor,
			float offsetY,
			float offsetX)
		{
			var rect = new RectangleF(
				offsetX + HeadBox.Left * factor,
				offsetY + HeadBox.Top * factor,
				HeadBox.Width * factor,
				HeadBox.Height * factor);
			bodyPath.AddEllipse(rect);
			// Ends the ellipse as its own figure so the next Bezier is not joined to it.
			bodyPath.CloseFigure();

			// The local legBottomPoints holds the translated LegTopPoints and the reverse; both
			// curves share endpoints, so the band they enclose is the same.
			var legBottomPoints = translate(LegTopPoints);
			var legTopPoints = translate(LegBottomPoints);
			var armsTopPoints = translate(ArmsTopPoints);
			var armsBottomPoints = translate(ArmsBottomPoints);

			bodyPath.AddBezier(legBottomPoints[0], legBottomPoints[1], legBottomPoints[2], legBottomPoints[3]);
			bodyPath.AddBezier(legTopPoints[0], legTopPoints[1], legTopPoints[2], legTopPoints[3]);
			bodyPath.CloseFigure();

			bodyPath.AddBezier(armsTopPoints[0], armsTopPoints[1], armsTopPoints[2], armsTopPoints[3]);
			bodyPath.AddBezier(armsBottomPoints[0], armsBottomPoints[1], armsBottomPoints[2], armsBottomPoints[3]);
			bodyPath.CloseFigure();
		}

		/// <summary>
		/// Adds each spark as its own closed polygon. translatePoints runs again on every call, so
		/// the spark path and the shadow path receive identical coordinates.
		/// </summary>
		private static void AddSparkPoints(GraphicsPath sparkPath, Func<PointF[], PointF[]> translatePoints)
		{
			foreach (var points in SparkPoints.Select(translatePoints))
			{
				sparkPath.AddLines(points);
				sparkPath.CloseFigure();
			}
		}

	}
}
