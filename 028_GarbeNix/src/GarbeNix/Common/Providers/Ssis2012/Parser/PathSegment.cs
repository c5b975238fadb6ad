/*
 * Represents one straight segment of a drawn path between two points, which can be shifted and
 * appended to a GraphicsPath.
 */
namespace GarbeNix.Common.Providers.Ssis2012.Parser
{
    using System;
    using System.Drawing;
    using System.Drawing.Drawing2D;

    public class PathSegment
    {
        public PathSegment(PointF start, PointF end)
        {
            this.Start = start;
            this.End = end;
        }

        public PointF Start
        {
            get;
            private set;
        }

        public PointF End
        {
            get;
            private set;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "x"), System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "y")]
        public virtual void Translate(float xDelta, float yDelta)
        {
            this.Start = new PointF(this.Start.X + xDelta, this.Start.Y + yDelta);
            this.End = new PointF(this.End.X + xDelta, this.End.Y + yDelta);
        }

        /// <summary>
        /// Appends a single line from Start to End; a null path throws ArgumentNullException.
        /// </summary>
        public virtual void AddToPath(GraphicsPath path)
        {
            if (path == null)
                throw new ArgumentNullException("path");

            path.AddLine(this.Start, this.End);
        }
    }
}
