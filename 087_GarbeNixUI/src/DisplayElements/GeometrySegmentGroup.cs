/*
 * Collects segments that share one source bounding box and fills them so the box fits a target
 * size with its aspect ratio kept. Draw picks one uniform scale, centers the box along the axis
 * with space to spare, and fills segments in insertion order, each with its own brush. The
 * caller's smoothing mode is restored after the segments are drawn.
 */
namespace GarbeNix.UI.DisplayElements
{
	using System;
	using System.Collections.Generic;
	using System.Drawing;
	using System.Drawing.Drawing2D;

	public class GeometrySegmentGroup : IEnumerable<GeometrySegment>
	{
		/// <summary>
		/// Bounding box of all segments in their own coordinates; Draw maps it onto the target
		/// rectangle.
		/// </summary>
		private readonly RectangleF _boundingBox;
		private readonly List<GeometrySegment> _segments = new List<GeometrySegment>();

		public GeometrySegmentGroup(RectangleF boundingBox)
		{
			_boundingBox = boundingBox;
		}

		public void Add(GeometrySegment segment)
		{
			if (segment == null) throw new ArgumentNullException("segment");

			_segments.Add(segment);
		}

		public void Add(IList<PointF> points, IList<byte> types, Color color, float monochromeAlpha, float left, float top)
		{
			if (points == null) throw new ArgumentNullException("points");
			if (types == null) throw new ArgumentNullException("types");

			_segments.Add(new GeometrySegment(points, types, color, monochromeAlpha, left, top));
		}

		public void Draw(Graphics graphics, SizeF size, PointF location, int alpha, Color? monochromeColor)
		{
			if (graphics == null) throw new ArgumentNullException("graphics");

			const SmoothingMode pathMode = SmoothingMode.AntiAlias;
			var currentSmoothingMode = graphics.SmoothingMode;

			graphics.SmoothingMode = pathMode;

			float scale;
			float offsetX;
			float offsetY;

			//See how our size compares to the bounding box. We'll scale geometry by whichever edge ratio is smaller
			if (size.Width / _boundingBox.Width < size.Height / _boundingBox.Height)
			{
				// The smaller ratio wins so the whole box fits: a 100x50 box drawn at 200x200
				// gives ratios 2 and 4, so scale is 2.
				scale = size.Width / _boundingBox.Width;

				var scaledHeight = scale * _boundingBox.Height;

				offsetX = location.X - scale * _boundingBox.X;
				// Centering on the slack axis: the scaled height is 100, so (200 - 100) / 2 = 50
				// is added; subtracting scale times the box origin puts the box corner at
				// location.
				offsetY = (size.Height - scaledHeight) / 2f + location.Y - scale * _boundingBox.Y;
			}
			else
			{
				scale = size.Height / _boundingBox.Height;

				var scaledWidth = scale * _boundingBox.Width;

				offsetX = (size.Width - scaledWidth) / 2f + location.X - scale * _boundingBox.X;
				offsetY = location.Y - scale * _boundingBox.Y;
			}

			var alphaDividedBy255 = alpha / 255f;

			foreach (var element in _segments)
			{
				using (var path = element.CreatePath(offsetX, offsetY, scale))
				{
					// In monochrome mode alpha is scaled by the segment's MonochromeAlpha: alpha
					// 128 with MonochromeAlpha 0.5 gives (int)(0.50196 * 0.5 * 255) = 64;
					// otherwise the segment color keeps its RGB and takes alpha unchanged.
					using (var brush = new SolidBrush(monochromeColor.HasValue ? Color.FromArgb((int)(alphaDividedBy255 * element.MonochromeAlpha * 255), monochromeColor.Value) : Color.FromArgb(alpha, element.Color)))
					{
						graphics.FillPath(brush, path);
					}
				}
			}

			graphics.SmoothingMode = currentSmoothingMode;
		}

		public IEnumerator<GeometrySegment> GetEnumerator()
		{
			return _segments.GetEnumerator();
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return this.GetEnumerator();
		}
	}
}
