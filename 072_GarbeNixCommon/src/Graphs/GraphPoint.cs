/*
 * Defines an immutable point of two doubles with value equality. Defining CODE_ANALYSIS keeps the
 * SuppressMessage attributes below in the compiled metadata, because that attribute is conditional
 * on this symbol.
 */
#define CODE_ANALYSIS

using System;

namespace GarbeNix.Common.Graphs
{
    public struct GraphPoint
    {
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "y", Justification = "Name is meaningful")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "x", Justification = "Name is meaningful")]
        public GraphPoint(double x, double y)
        {
            xBacking = x;
            yBacking = y;
        }

        /// <summary>
        /// Shared origin returned by Empty; IsEmpty compares against zero rather than against this
        /// instance.
        /// </summary>
        static readonly GraphPoint emptyBacking = new GraphPoint(0,0);

        private readonly double xBacking;
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "X", Justification = "Name is meaningful")]
        public double X { get { return xBacking; } }

        private readonly double yBacking;
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Y", Justification = "Name is meaningful")]
        public double Y { get { return yBacking; } }

        public static GraphPoint Empty { get { return emptyBacking; } }

        public static bool IsEmpty(GraphPoint graphPoint)
        {
            // A point is empty only when both coordinates are zero, so (0, 5) is not empty.
            return Math.Abs(graphPoint.X - 0) < double.Epsilon && Math.Abs(graphPoint.Y - 0) < double.Epsilon;
        }

        public override bool Equals(object obj)
        {
            if (!(obj is GraphPoint))
                return false;

            return Equals((GraphPoint)obj);
        }

        public bool Equals(GraphPoint graphPoint)
        {
            // Because double.Epsilon is the smallest positive double, each test passes only when
            // the difference is exactly zero; for example, 1.0 and 1.0000001 are unequal.
            return Math.Abs(graphPoint.X - X) < double.Epsilon && Math.Abs(graphPoint.Y - Y) < double.Epsilon;
        }

        public static bool operator ==(GraphPoint point1, GraphPoint point2)
        {
            return point1.Equals(point2);
        }

        public static bool operator !=(GraphPoint point1, GraphPoint point2)
        {
            return !point1.Equals(point2);
        }

        public override int GetHashCode()
        {
            // XOR makes (1, 2) and (2, 1) hash alike, and Equals still tells them apart.
            return X.GetHashCode() ^ Y.GetHashCode();
        }
    }
}
