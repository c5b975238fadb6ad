/*
 * Describes one straight piece of a connector line between two points. Translate shifts both ends
 * by the same delta, and AddToPath appends the segment to a GraphicsPath as a line. Subclasses
 * override both methods to carry extra points and to draw a different shape.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace GarbeNix.Common.Providers.Ssis2017.Parser {
    public class PathSegment {
        public PathSegment(PointF start, PointF end) {
            this.Start = start;
            this.End = end;
        }

        public PointF Start { get; private set; }

        public PointF End { get; private set; }

        public virtual void Translate(float xDelta, float yDelta) {
            this.Start = new PointF(this.Start.X + xDelta, this.Start.Y + yDelta);
            this.End = new PointF(this.End.X + xDelta, this.End.Y + yDelta);
        }

        public virtual void AddToPath(GraphicsPath path) {
            if(path == null) {
                throw new ArgumentNullException("path");
            }

            path.AddLine(this.Start, this.End);
        }
    }
}
