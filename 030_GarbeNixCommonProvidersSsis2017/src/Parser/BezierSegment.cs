/*
 * Describes a cubic Bezier piece of a connector line, adding two control points to the start and
 * end held by PathSegment. Translate moves the control points by the same delta as the ends, so
 * the curve keeps its shape when the whole drawing is shifted. AddToPath appends the curve to the
 * GraphicsPath instead of a straight line.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace GarbeNix.Common.Providers.Ssis2017.Parser {
    internal class BezierSegment : PathSegment {
        public PointF ControlPoint1 { get; private set; }

        public PointF ControlPoint2 { get; private set; }

        public BezierSegment(PointF start, PointF controlPoint1, PointF controlPoint2, PointF end) : base(start, end) {
            this.ControlPoint1 = controlPoint1;
            this.ControlPoint2 = controlPoint2;
        }

        public override void Translate(float xDelta, float yDelta) {
            base.Translate(xDelta, yDelta);

            this.ControlPoint1 = new PointF(this.ControlPoint1.X + xDelta, this.ControlPoint1.Y + yDelta);
            this.ControlPoint2 = new PointF(this.ControlPoint2.X + xDelta, this.ControlPoint2.Y + yDelta);
        }

        public override void AddToPath(GraphicsPath path) {
            if(path == null) {
                throw new ArgumentNullException("path");
            }
            path.AddBezier(this.Start, this.ControlPoint1, this.ControlPoint2, this.End);
        }
    }
}
