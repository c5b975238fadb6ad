/*
 * Holds one shape's path points and point-type bytes, copied into arrays, with its fill color and
 * relative alpha, and builds a freshly transformed GraphicsPath from them on each request.
 */
namespace GarbeNix.UI.DisplayElements
{
	using System;
	using System.Collections.Generic;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using System.Linq;

	public class GeometrySegment
	{
		private readonly float _left;
		private readonly PointF[] _points;
		private readonly float _top;
		private readonly byte[] _types;

		public GeometrySegment(IList<PointF> points, IList<byte> types, Color color, float monochromeAlpha, float left, float top)
		{
			if (points == null) throw new ArgumentNullException("points");
			if (types == null) throw new ArgumentNullException("types");

			_points = points.ToArray();
			_types = types.ToArray();

			this.Color = color;
			this.MonochromeAlpha = monochromeAlpha;

			_left = left;
			_top = top;
		}

		public Color Color { get; private set; }
		public float MonochromeAlpha { get; private set; }

		public GraphicsPath CreatePath(float offsetX, float offsetY, float scale)
		{
			GraphicsPath path = null;

			try
			{
				path = new GraphicsPath(_points, _types);

				// Each point maps to scale * (x + _left) + offsetX, and likewise for y; with scale
				// 2, _left 3 and offsetX 10, x = 1 becomes 18.
				using (var matrix = new Matrix(scale, 0f, 0f, scale, _left * scale + offsetX, _top * scale + offsetY))
				{
					path.Transform(matrix);
				}

				return path;
			}
			catch
			{
				// The caller owns the returned path, so a partly built path is disposed here
				// before the exception is rethrown.
				if (path != null) path.Dispose();

				throw;
			}
		}
	}
}
