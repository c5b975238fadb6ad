/*
 * Keeps a cached match range per slot of a fixed-size table for the differencing code. Each entry
 * holds a start index and a length whose value also encodes its state. PageCache creates entries
 * lazily on first GetEntry. Callers record results with SetMatch or Invalidate and check them
 * against a range with Validate.
 */
using GarbeNix.Common.Text.Differencing;

namespace Licensing
{
    // Hold match information for a cached range
    internal class PageCacheEntry
    {
        private const int NoMatch = -1;

        /// <summary>
        /// Doubles as the state flag: -2 means unknown (after Reset), NoMatch (-1) means no match,
        /// and a positive value is the matched length.
        /// </summary>
        private int _length;            // data length

        private int _startIndex;         // start position

        public PageCacheEntry()
        {
            this.Reset();
        }

        public int StartIndex
        {
            get { return this._startIndex; }
            private set { this._startIndex = value; }
        }

        public int EndIndex { get { return this.StartIndex + this._length - 1; } }

        public int ResultCount
        {
            get
            {
                // Length 5 gives 5, length 0 gives 1, and -1 or -2 give 0.
                return (this._length > 0) ? this._length : (this._length == 0) ? 1 : 0;
            }
        }

        public DiffStatus Status
        {
            get
            {
                // A length of 0 falls through to Unknown, not Matched.
                return (this._length > 0)
                        ? DiffStatus.Matched
                        : (this._length == NoMatch) ? DiffStatus.NoMatch : DiffStatus.Unknown;
            }
        }

        protected void Reset()
        {
            this.StartIndex = -1;
            this._length = -2;
        }

        public void SetMatch(int start, int length)
        {
            this.StartIndex = start;
            this._length = length;
        }

        public void Invalidate()
        {
            this.StartIndex = -1;
            this._length = NoMatch;
        }

        /// <summary>
        /// Resets the entry when its match does not fit the given range and count
        /// </summary>
        /// <param name="start"></param>
        /// <param name="end"></param>
        /// <param name="count"></param>
        /// <returns>Whether the entry holds a known state</returns>
        public bool Validate(int start, int end, int count)
        {
            // Only a positive match is checked: start 3 with length 4 spans 3..6, so a range of
            // 0..5 resets it because EndIndex 6 exceeds 5, as does a count below 4.
            if (this._length > 0 && (count < this._length || this.StartIndex < start || this.EndIndex > end))
            {
                this.Reset();
            }

            // True for matched, no-match and zero-length entries, and false only for the reset
            // state.
            return this._length != -2;
        }
    }

    // Cache of entries
    internal class PageCache
    {
        private readonly PageCacheEntry[] _table;

        public PageCache(int length)
        {
            this._table = new PageCacheEntry[length];
        }

        public PageCacheEntry GetEntry(int index)
        {
            // Entries are created on first access and then reused; an index outside the table
            // length throws.
            return _table[index] ?? (_table[index] = new PageCacheEntry());
        }
    }
}
