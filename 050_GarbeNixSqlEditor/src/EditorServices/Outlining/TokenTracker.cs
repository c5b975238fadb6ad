/*
 * Keeps items in a list sorted by the start offset of their text range, and provides trackers that
 * add items and keep them in step with document edits. AddNode first removes every tracked item
 * whose range intersects the new one, so the tracked ranges never overlap. BringUpToDate
 * translates each range to a new snapshot, drops ranges that were deleted or that the subclass
 * rejects, and replaces each kept item with the mutator's result. A static lock guards every
 * tracker operation, and GetData returns a copy so callers never see the live list.
 */
#region using directives

using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

using ActiproSoftware.Text;

#endregion using directives

namespace GarbeNix.SqlEditor.EditorServices.Outlining
{
    /// <summary>
    /// Holds the order only through Add. The indexer setter and RemoveAt do not re-sort the list.
    /// </summary>
    public class SortedTextRangeItemList<T>
    {
        private readonly IComparer<T> _comparer;

        public Func<T, TextSnapshotRange> Selector
        {
            get;
            private set;
        }

        /// <summary>
        /// Builds the item for a translated range. BringUpToDate calls it for every item it keeps.
        /// </summary>
        public Func<T, TextSnapshotRange, T> Mutator
        {
            get;
            private set;
        }

        readonly List<T> _orderedList = new List<T>();

        public SortedTextRangeItemList(Func<T, TextSnapshotRange> selector, Func<T, TextSnapshotRange, T> mutator)
        {
            if (selector == null) throw new ArgumentNullException("selector");
            Selector = selector;
            Mutator = mutator;
            _comparer = new TextSnapshotRangeComparer<T>(selector);
        }

        public int Count
        {
            get { return _orderedList.Count; }
        }

        /// <summary>
        /// The setter writes in place without re-sorting. A replacement with a different start
        /// offset can leave the list out of order, so any later binary search in Add would then
        /// place items unreliably.
        /// </summary>
        public T this[int index]
        {
            get { return _orderedList[index]; }
            set { _orderedList[index] = value; }
        }

        public void RemoveAt(int index)
        {
            _orderedList.RemoveAt(index);
        }

        /// <summary>
        /// BinarySearch returns the complement of the insertion point when no equal start exists.
        /// Example: with starts [10, 30], adding 20 returns ~1, and ~(~1) = 1 puts the item between
        /// the other two. On an equal start, the new item goes in at the index that was found.
        /// </summary>
        public int Add(T newItem)
        {
            int index = _orderedList.BinarySearch(newItem, _comparer);
            if (index < 0)
                index = ~index;
            _orderedList.Insert(index, newItem);
            return index;
        }

        /// <summary>
        /// A shallow copy of the list: later changes to the list do not affect it, but the items
        /// themselves are the same ones.
        /// </summary>
        public IList<T> Copy()
        {
            return new List<T>(_orderedList);
        }

        public void Clear()
        {
            _orderedList.Clear();
        }
    }

    /// <summary>
    /// Fixes the item type to SnapshotToken and uses SortedSnapshotTokenList as the backing list.
    /// </summary>
    public abstract class TokenTracker : TokenTracker<SnapshotToken>
    {
        protected TokenTracker()
            : base(new SortedSnapshotTokenList())
        {
        }
    }

    public abstract class TokenTracker<T>
    {
        private readonly SortedTextRangeItemList<T> _rangeList;
        readonly Func<T, TextSnapshotRange> _selector;
        readonly Func<T, TextSnapshotRange, T> _mutator;

        /// <summary>
        /// Static in a generic class, so one lock exists per item type T and is shared by every
        /// tracker of that type.
        /// </summary>
        private static readonly object LockObject = new object();

        /// <summary>
        /// Called during BringUpToDate for each range that survived translation. Returning false
        /// removes the item.
        /// </summary>
        protected abstract bool IsTokenStillValid(TextSnapshotRange oldRange, TextSnapshotRange newRange);

        protected TokenTracker(SortedTextRangeItemList<T> rangeList)
        {
            if (rangeList == null) throw new ArgumentNullException("rangeList");
            _rangeList = rangeList;
            _selector = rangeList.Selector;
            _mutator = rangeList.Mutator;
        }

        /// <summary>
        /// Replaces every tracked item whose range intersects the new range, then inserts the new
        /// item in sorted position. Example: with [5,10) and [20,30) tracked, adding [8,22) removes
        /// both and keeps one item.
        /// </summary>
        public void AddNode(T range)
        {
            if (range == null)
                throw new ArgumentNullException("range");
            lock (LockObject)
            {
                TextSnapshotRange newRange = _selector(range);
                // scan the list and remove intersecting tokens/nodes
                for (int i = _rangeList.Count - 1; i >= 0; i--)
                {
                    if (_selector(_rangeList[i]).IntersectsWith(newRange))
                    {
                        _rangeList.RemoveAt(i);
                    }
                }
                _rangeList.Add(range);
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "Considered.")]
        public IList<T> GetData()
        {
            lock (LockObject)
            {
                return _rangeList.Copy();
            }
        }

        /// <summary>
        /// Translates every range with exact tracking, then removes ranges that were deleted or
        /// fail IsTokenStillValid, and stores the mutator's result for the rest. The backward loop
        /// keeps removals from skipping items.
        /// </summary>
        public void BringUpToDate(ITextSnapshot newSnapshot)
        {
            lock (LockObject)
            {
                // scan the list and remove invalid ranges
                for (int i = _rangeList.Count - 1; i >= 0; i--)
                {
                    T original = _rangeList[i];
                    var oldRange = _selector(original);
                    var newRange = oldRange.TranslateTo(newSnapshot, TextRangeTrackingModes.TrackExactRange);
                    if (newRange.IsDeleted || !IsTokenStillValid(oldRange, newRange))
                    {
                        _rangeList.RemoveAt(i);
                        continue;
                    }

                    T translated = _mutator(original, newRange);

                    // Written in place through the indexer. Exact translation of non-overlapping
                    // ranges is relied on to keep the start order.
                    _rangeList[i] = translated;
                }
            }
        }

        internal void Clear()
        {
            lock (LockObject)
            {
                _rangeList.Clear();
            }
        }

        /// <summary>
        /// Reads the count under the lock, but another thread may change the list as soon as the
        /// lock is released.
        /// </summary>
        public bool HasEntries
        {
            get
            {
                lock (LockObject)
                {
                    return _rangeList.Count > 0;
                }
            }
        }
    }
}
