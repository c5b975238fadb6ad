/*
 * Orders items by the start offset of the range that the selector returns for each item.
 */
using System;
using System.Collections.Generic;
using ActiproSoftware.Text;

namespace GarbeNix.SqlEditor.EditorServices.Outlining
{
    internal class TextSnapshotRangeComparer<T> : IComparer<T>
    {
        private readonly Func<T, TextSnapshotRange> _selector;

        public TextSnapshotRangeComparer(Func<T, TextSnapshotRange> selector)
        {
            _selector = selector;
        }

        public int Compare(T x, T y)
        {
            var xr = _selector(x);
            var yr = _selector(y);

            // End offsets are not compared. Two ranges that start at the same offset compare as
            // equal, whatever their lengths.
            return xr.StartOffset.CompareTo(yr.StartOffset);
        }
    }
}
