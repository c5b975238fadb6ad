using System;
using System.Diagnostics;

namespace GarbeNix.RowStoreGrid.UI
{
    /// <summary>
    /// A structure to point at a
    /// particular cell in a data grid.
    /// </summary>
    [DebuggerDisplay("Cell ({X}, {Y})")]
    public struct CellReference: IEquatable<CellReference>
    {
        /// <summary>
        /// X is the column index and Y the row index, as OwnerGridRow builds new
        /// CellReference(columnIndex, rowIndex) when looking up cell highlights.
        /// </summary>
        public CellReference(int x, int y)
        {
            X = x;
            Y = y;
        }

        /// <summary>
        /// The location of the x member
        /// </summary>
        public int X { get; }

        /// <summary>
        /// The location of the y member
        /// </summary>
        public int Y { get; }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        /// <returns>
        /// true if the current object is equal to the <paramref name="other"/> parameter; otherwise, false.
        /// </returns>
        /// <param name="other">An object to compare with this object.</param>
        public bool Equals(CellReference other)
        {
            // Both coordinates must match; the operators below apply the same rule, so all three
            // comparisons agree.
            return X == other.X && Y == other.Y;
        }

        /// <summary>
        /// An arbitrary hash
        /// </summary>
        /// <returns>the hash code for the current object</returns>
        public override int GetHashCode()
        {
            // XOR makes swapped coordinates collide, e.g. (2, 5) and (5, 2) both hash to 7, and
            // every diagonal cell (n, n) hashes to 0; equality stays correct, only dictionary
            // lookups slow down.
            return X ^ Y;
        }

        /// <summary>
        /// Indicates whether this instance and a specified object are equal.
        /// </summary>
        /// <param name="obj">The object to compare to the current instance.</param>
        /// <returns>
        /// true if <paramref name="obj"/> and this instance are the same type and represent the same value; otherwise, false.
        /// </returns>
        public override bool Equals(object obj)
        {
            // A boxed value of any other type, or null, is never equal.
            return obj is CellReference && Equals((CellReference)obj);
        }

        /// <summary>
        /// Equals operator
        /// </summary>
        /// <param name="left">The left.</param>
        /// <param name="right">The right.</param>
        public static bool operator ==(CellReference left, CellReference right)
        {
            return left.X == right.X && left.Y == right.Y;
        }

        /// <summary>
        /// Does not equal operator
        /// </summary>
        /// <param name="left">The left.</param>
        /// <param name="right">The right.</param>
        public static bool operator !=(CellReference left, CellReference right)
        {
            return left.X != right.X || left.Y != right.Y;
        }
    }
}
