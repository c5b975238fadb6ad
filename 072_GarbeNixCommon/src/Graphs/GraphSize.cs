#region Imports

using System;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Properties;

#endregion

namespace GarbeNix.Common.Graphs {
    /// <summary>
    ///   Contains information about the size attributes of a hierarchy layout in the layout algorithm.
    /// </summary>
    public struct GraphSize {
        private readonly double _height;
        private readonly double _width;

        /// <summary>
        ///   Initializes a new instance of the <see cref = "GraphSize" /> struct.
        /// </summary>
        /// <param name = "width">The width.</param>
        /// <param name = "height">The height.</param>
        /// <exception cref = "System.ArgumentOutOfRangeException">
        ///   <paramref name = "width" /> is &lt; 0
        ///   <br />
        ///   <paramref name = "height" /> is &lt; 0
        /// </exception>
        public GraphSize(double width, double height) {
            // Zero is allowed, so Empty can be made. A NaN argument fails both comparisons and is
            // therefore accepted.
            if (width < 0) {
                throw new ArgumentOutOfRangeException("width", Resources.GraphSize_Width_Width_must_be_a_positive_value_greater_than_or_equal_to_zero);
            }

            if (height < 0) {
                throw new ArgumentOutOfRangeException("height", Resources.GraphSize_Height_Height_must_be_a_positive_value_greater_than_or_equal_to_zero);
            }

            _width = width;
            _height = height;
        }

        /// <summary>
        /// This field is declared after the constructor, but static fields are still set up before
        /// Empty is first read.
        /// </summary>
        private static readonly GraphSize s_empty = new GraphSize(0, 0);

        /// <summary>
        ///   Gets the height.
        /// </summary>
        /// <value>The height.</value>
        public double Height {
            get { return _height; }
        }

        /// <summary>
        ///   Gets the width.
        /// </summary>
        /// <value>The width.</value>
        public double Width {
            get { return _width; }
        }

        /// <summary>
        ///   Gets instance of a <see cref = "GraphSize" /> with a height and width of zero.
        /// </summary>
        /// <value>The empty.</value>
        public static GraphSize Empty {
            get { return s_empty; }
        }

        /// <summary>
        ///   Determines whether [is empty] [the specified graph size].
        /// </summary>
        /// <param name = "graphSize">Size of the graph.</param>
        /// <returns></returns>
        public static bool IsEmpty(GraphSize graphSize) {
            // double.Epsilon is the smallest positive double, so this is in effect an exact test
            // for zero.
            return Math.Abs(graphSize._height - 0f) < double.Epsilon && Math.Abs(graphSize._width - 0f) < double.Epsilon;
        }

        /// <summary>
        ///   Compares two <see cref = "GraphSize" /> objects. The result specifies whether the values
        ///   of the <see cref = "P:GraphSize.Width" /> and <see cref = "P:GraphSize.Height" /> properties of the two
        ///   <see
        ///     cref = "GraphSize" />
        ///   objects are equal.
        /// </summary>
        /// <param name="obj">An object to compare to this instance.</param>
        /// <returns>True if obj has equal values else false.</returns>
        public override bool Equals(object obj) {
            if (obj is GraphSize) {
                return this.Equals((GraphSize)obj);
            }
            return false;
        }

        /// <summary>
        /// Compares two <see cref = "GraphSize" /> objects. The result specifies whether the values
        ///   of the <see cref = "P:GraphSize.Width" /> and <see cref = "P:GraphSize.Height" /> properties of the two
        ///   <see cref = "GraphSize" />
        ///    objects are equal.
        /// </summary>
        /// <param name="graphSize">The <see cref="GraphSize"/> to test for equality.</param>
        /// <returns>True if <paramref name="graphSize"/> has equal values else false.</returns>
        public bool Equals(GraphSize graphSize) {
            // Because of double.Epsilon this comparison is in effect exact. Sizes that differ by
            // rounding error, such as 0.1+0.2 and 0.3, are not equal.
            return Math.Abs(graphSize.Width - this.Width) < double.Epsilon && Math.Abs(graphSize.Height - this.Height) < double.Epsilon;
        }

        /// <summary>
        ///   Compares two <see cref = "GraphSize" /> objects. The result specifies whether the values
        ///   of the <see cref = "P:GraphSize.Width" /> and <see cref = "P:GraphSize.Height" /> properties of the two
        ///   <see
        ///     cref = "GraphSize" />
        ///   objects are equal.
        /// </summary>
        /// <param name="size1">The <see cref="GraphSize"/> instance to test for equality.</param>
        /// <param name="size2">The <see cref="GraphSize"/> instance to test for equality.</param>
        /// <returns></returns>
        public static bool operator ==(GraphSize size1, GraphSize size2) {
            return size1.Equals(size2);
        }

        /// <summary>
        ///   Compares two <see cref = "GraphSize" /> objects.
        ///   The result specifies whether the values of
        ///   the <see cref = "P:GraphSize.Width" /> and <see cref = "P:GraphSize.Height" /> properties of the two
        ///   <see cref = "GraphSize" />
        ///   objects are unequal.
        /// </summary>
        /// <param name="size1">The <see cref="GraphSize"/> instance to test for inequality.</param>
        /// <param name="size2">The <see cref="GraphSize"/> instance to test for inequality.</param>
        /// <returns></returns>
        public static bool operator !=(GraphSize size1, GraphSize size2) {
            return !size1.Equals(size2);
        }

        /// <summary>
        ///   Gets the hash code for this instance.
        /// </summary>
        /// <returns>The hash code</returns>
        public override int GetHashCode() {
            // XOR makes the hash symmetric, so sizes (2,3) and (3,2) get the same hash code.
            return Width.GetHashCode() ^ Height.GetHashCode();
        }
    }
}
