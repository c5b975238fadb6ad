using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace SSIS2008Provider.Parser
{
	/// <summary>
	///     Represents a path segment (a simple line segment for drawing connectors).
	/// </summary>
	public class PathSegment
	{
		/// <summary>
		///     Initializes a new instance of the <see cref="PathSegment" /> class.
		/// </summary>
		///
		/// <param name="start"> The start coordinates. </param>
		/// <param name="end">   The end coordinates. </param>
		public PathSegment(PointF start, PointF end)
		{
			Start = start;
			End = end;
		}

		/// <summary>
		///     Gets the start.
		/// </summary>
		///
		/// <value>
		///     The start.
		/// </value>
		public PointF Start { get; private set; }

		/// <summary>
		///     Gets the end.
		/// </summary>
		///
		/// <value>
		///     The end.
		/// </value>
		public PointF End { get; private set; }

		/// <summary>
		///     Translates the path by the specified deltas.
		/// </summary>
		///
		/// <param name="xDelta"> The x delta. </param>
		/// <param name="yDelta"> The y delta. </param>
		[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "x")]
		[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "y")]
		public virtual void Translate(float xDelta, float yDelta)
		{
			// Start and end are moved by the same deltas so the segment keeps its length and
			// direction.
			var point = new PointF(Start.X + xDelta, Start.Y + yDelta);
			Start = point;
			var delta = new PointF(End.X + xDelta, End.Y + yDelta);
			End = delta;
		}

		/// <summary>
		///     Adds this path segment to a graphics.
		/// </summary>
		///
		/// <param name="path"> The path to add this segment to. </param>
		public virtual void AddToPath(GraphicsPath path)
		{
			if(path == null)
			{
				throw new ArgumentNullException("path");
			}

			// Adding consecutive segments to one GraphicsPath connects them into a single polyline
			// figure.
			path.AddLine(Start, End);
		}
	}
}
