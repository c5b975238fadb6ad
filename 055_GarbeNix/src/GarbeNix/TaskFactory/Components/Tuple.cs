/*
 * Defines two- and three-item tuples that compare and hash each item through that item type's
 * default EqualityComparer, which lets them serve as dictionary keys. Their string form is built
 * with string.Format. Items are set only by the constructor, so a tuple's hash stays stable while
 * it sits in a hashed collection. Equality requires the same closed generic type, so a
 * Tuple<int,string> never equals a Tuple<object,string> even when the items match.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;

namespace GarbeNix.TaskFactory.Components
{
    [DebuggerDisplay("Item1={Item1};Item2={Item2}")]
    public class Tuple<T1, T2> : IFormattable
    {
        private static readonly IEqualityComparer<T1> item1Comparer = EqualityComparer<T1>.Default;
        private static readonly IEqualityComparer<T2> item2Comparer = EqualityComparer<T2>.Default;

        public Tuple(T1 item1, T2 item2)
        {
            Item1 = item1;
            Item2 = item2;
        }

        public T1 Item1 { get; private set; }
        public T2 Item2 { get; private set; }

        /// <summary>
        /// Null items are skipped and add nothing. The running value is shifted left three bits
        /// before the second hash is XORed in, so swapping the items usually changes the result.
        /// Example: item hashes 1 and 2 give (1 &lt;&lt; 3) ^ 2 = 10; a null first item with hash 2
        /// for the second gives 2.
        /// </summary>
        public override int GetHashCode()
        {
            int hashCode = 0;

            if (Item1 != null)
            {
                hashCode = hashCode ^ item1Comparer.GetHashCode(Item1);
            }

            if (Item2 != null)
            {
                hashCode = (hashCode << 3) ^ item2Comparer.GetHashCode(Item2);
            }

            return hashCode;
        }

        public override bool Equals(object obj)
        {
            var otherTuple = obj as Tuple<T1, T2>;

            if (otherTuple == null)
            {
                return false;
            }

            // The second item is compared only when the first items are equal.
            if (item1Comparer.Equals(Item1, otherTuple.Item1))
            {
                return item2Comparer.Equals(Item2, otherTuple.Item2);
            }
            else
            {
                return false;
            }
        }

        public override string ToString()
        {
            return this.ToString(null, CultureInfo.CurrentCulture);
        }

        /// <summary>
        /// A null format falls back to "{0},{1}". A caller's format is used as a composite format
        /// string with Item1 and Item2 as arguments 0 and 1.
        /// </summary>
        public string ToString(string format, IFormatProvider formatProvider)
        {
            return string.Format(formatProvider, format ?? "{0},{1}", Item1, Item2);
        }
    }

    [DebuggerDisplay("Item1={Item1};Item2={Item2};Item3={Item3}")]
    public class Tuple<T1, T2, T3> : IFormattable
    {
        private static readonly IEqualityComparer<T1> item1Comparer = EqualityComparer<T1>.Default;
        private static readonly IEqualityComparer<T2> item2Comparer = EqualityComparer<T2>.Default;
        private static readonly IEqualityComparer<T3> item3Comparer = EqualityComparer<T3>.Default;

        public Tuple(T1 item1, T2 item2, T3 item3)
        {
            Item1 = item1;
            Item2 = item2;
            Item3 = item3;
        }

        public T1 Item1 { get; private set; }
        public T2 Item2 { get; private set; }
        public T3 Item3 { get; private set; }

        /// <summary>
        /// Unlike the two-item version, null items go straight to the default comparer, which gives
        /// 0 for null.
        /// </summary>
        public override int GetHashCode()
        {
            return CombineHashCodes(item1Comparer.GetHashCode(Item1),
                item2Comparer.GetHashCode(Item2),
                item3Comparer.GetHashCode(Item3));
        }

        /// <summary>
        /// Computes h1 * 33 XOR h2. Example: h1 = 2 and h2 = 1 give (64 + 2) ^ 1 = 67.
        /// </summary>
        internal static int CombineHashCodes(int h1, int h2)
        {
            return ((h1 << 5) + h1) ^ h2;
        }

        /// <summary>
        /// Folds left: the first two hashes are combined, then the third is mixed into that result.
        /// </summary>
        internal static int CombineHashCodes(int h1, int h2, int h3)
        {
            return CombineHashCodes(CombineHashCodes(h1, h2), h3);
        }

        public override bool Equals(object obj)
        {
            var otherTuple = obj as Tuple<T1, T2, T3>;

            if (otherTuple == null)
            {
                return false;
            }

            if (item1Comparer.Equals(Item1, otherTuple.Item1)
                && item2Comparer.Equals(Item2, otherTuple.Item2)
                && item3Comparer.Equals(Item3, otherTuple.Item3))
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        public override string ToString()
        {
            return this.ToString(null, CultureInfo.CurrentCulture);
        }

        public string ToString(string format, IFormatProvider formatProvider)
        {
            // A null format falls back to "{0},{1},{2}", with Item1, Item2 and Item3 as arguments
            // 0, 1 and 2.
            return string.Format(formatProvider, format ?? "{0},{1},{2}", Item1, Item2, Item3);
        }
    }
}
