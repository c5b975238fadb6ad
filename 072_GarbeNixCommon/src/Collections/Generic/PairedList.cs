/*
 * Keeps an ordered, index-addressable list of value pairs, each wrapped in a PairedEntry. The two
 * values of an entry are set once by its constructor through private setters. PairedList passes
 * every operation straight to an inner List<T>, so ordering, duplicates, bounds checks and
 * enumeration rules are those of List<T>, and Sort rearranges the entries with the given comparer.
 */
#define CODE_ANALYSIS
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.Common.Collections.Generic
{
    public class PairedEntry<TEntry, TAssociated>
    {
        #region Constructor
        public PairedEntry(TEntry entry, TAssociated associatedEntry)
        {
            Entry = entry;
            AssociatedEntry = associatedEntry;
        }
        #endregion

        #region Public Properties
        public TEntry Entry { get; private set; }
        public TAssociated AssociatedEntry { get; private set; }
        #endregion
    }

    public class PairedList<TEntry, TAssociatedEntry> : IEnumerable<PairedEntry<TEntry, TAssociatedEntry>>
    {
        #region private objects
        private readonly List<PairedEntry<TEntry, TAssociatedEntry>> _entryList;
        #endregion

        #region Constructors
        public PairedList() { _entryList = new List<PairedEntry<TEntry, TAssociatedEntry>>(); }

        /// <summary>
        /// The compiler keeps SuppressMessage attributes only when CODE_ANALYSIS is defined, which
        /// the #define at the top ensures.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Totally necessary")]
        public PairedList(IEnumerable<PairedEntry<TEntry, TAssociatedEntry>> initialEntries) { _entryList = new List<PairedEntry<TEntry, TAssociatedEntry>>(initialEntries); }

        public PairedList(int capacity) { _entryList = new List<PairedEntry<TEntry, TAssociatedEntry>>(capacity); }
        #endregion

        #region Public Methods
        /// <summary>
        /// There is no check for an existing entry, so the same pair can be added more than once.
        /// </summary>
        public void Add(TEntry entry, TAssociatedEntry associatedEntry) { _entryList.Add(new PairedEntry<TEntry, TAssociatedEntry>(entry, associatedEntry)); }

        public void Clear() { _entryList.Clear(); }

        public int Count { get { return _entryList.Count; } }

        /// <summary>
        /// Throws ArgumentOutOfRangeException for an index outside 0 to Count-1.
        /// </summary>
        public PairedEntry<TEntry, TAssociatedEntry> this[int index] { get { return _entryList[index]; } }

        public IEnumerator<PairedEntry<TEntry, TAssociatedEntry>> GetEnumerator() { return _entryList.GetEnumerator(); }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return _entryList.GetEnumerator(); }

        /// <summary>
        /// List&lt;T&gt;.Sort is not stable, so pairs that the comparer rates as equal may change
        /// order.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Totally necessary")]
        public void Sort(IComparer<PairedEntry<TEntry, TAssociatedEntry>> comparer) { _entryList.Sort(comparer); }

        public void RemoveAt(int index) { _entryList.RemoveAt(index); }
        #endregion
    }
}
