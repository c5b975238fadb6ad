/*
 * Two immutable value types hold a graph position and a non-negative graph extent. Each compares
 * by its two values, and == and != go through its typed Equals. Empty is the all-zero instance,
 * the same value that default(...) yields.
 */
using System;

namespace GarbeNix.Common.Graphs
{
    public struct GraphPoint
    {
        private readonly double x;

        private readonly double y;

        public GraphPoint(double x, double y)
        {
            this.x = x;
            this.y = y;
        }

        public static GraphPoint Empty => new GraphPoint(0, 0);

        public double X => x;

        public double Y => y;

        public static bool operator !=(GraphPoint point1, GraphPoint point2)
        {
            return !point1.Equals(point2);
        }

        public static bool operator ==(GraphPoint point1, GraphPoint point2)
        {
            return point1.Equals(point2);
        }

        /// <summary>
        /// A coordinate whose magnitude is below double.Epsilon can only be zero, so this is true
        /// exactly for Empty, default(GraphPoint) or negative zeros.
        /// </summary>
        public static bool IsEmpty(GraphPoint graphPoint)
        {
            return Math.Abs(graphPoint.X) < double.Epsilon && Math.Abs(graphPoint.Y) < double.Epsilon;
        }

        public override bool Equals(object obj)
        {
            if(!(obj is GraphPoint))
                return false;

            return Equals((GraphPoint) obj);
        }

        public bool Equals(GraphPoint graphPoint)
        {
            // double.Epsilon is the smallest positive double, so a difference under it means the
            // coordinates are equal. For example, (1.5, 2) equals (1.5, 2) but not (1.5,
            // 2.0000001).
            return Math.Abs(graphPoint.X - X) < double.Epsilon && Math.Abs(graphPoint.Y - Y) < double.Epsilon;
        }

        public override int GetHashCode()
        {
            // XOR is symmetric, so swapped points such as (1, 2) and (2, 1) get the same hash.
            return X.GetHashCode() ^ Y.GetHashCode();
        }
    }

    public struct GraphSize
    {
        private readonly double height;

        private readonly double width;

        public GraphSize(double width, double height)
        {
            // Both checks run before any field is set, so a throw leaves no partly built size;
            // zero width or height is accepted.
            if(width < 0)
                throw new ArgumentOutOfRangeException("width", Resources.GraphSizeNegativeWidthException);

            if (height < 0)
                throw new ArgumentOutOfRangeException("height", Resources.GraphSizeNegativeHeightException);

            this.width = width;
            this.height = height;
        }

        public static GraphSize Empty => new GraphSize(0, 0);

        public double Height => height;

        public double Width => width;

        public static bool operator !=(GraphSize size1, GraphSize size2)
        {
            return !size1.Equals(size2);
        }

        public static bool operator ==(GraphSize size1, GraphSize size2)
        {
            return size1.Equals(size2);
        }

        public static bool IsEmpty(GraphSize graphSize)
        {
            // Since constructed sizes can't be negative, comparing each magnitude with
            // double.Epsilon is a test for zero.
            return Math.Abs(graphSize.height) < double.Epsilon && Math.Abs(graphSize.width) < double.Epsilon;
        }

        public override bool Equals(object obj)
        {
            if (!(obj is GraphSize))
                return false;

            return Equals((GraphSize) obj);
        }

        /// <summary>
        /// Same exact-match test as GraphPoint, applied to width and height.
        /// </summary>
        public bool Equals(GraphSize graphSize)
        {
            return Math.Abs(graphSize.Width - Width) < double.Epsilon &&
                   Math.Abs(graphSize.Height - Height) < double.Epsilon;
        }

        public override int GetHashCode()
        {
            return Width.GetHashCode() ^ Height.GetHashCode();
        }
    }
}
