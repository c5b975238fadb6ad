/*
 * Stores items in a fixed array of buckets picked by hash code, keeping duplicates and items with
 * equal hashes side by side. Add, Contains and Remove reach a bucket through the provider's hash
 * of the item, while the lookup methods start from a hash the caller already has and filter the
 * bucket down to exact hash matches. Buckets are created on the first Add into them and set back
 * to null by Clear, and Count is updated by Add, Remove and Clear. The nested enumerator walks
 * buckets in index order and each bucket's items in insertion order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
namespace GarbeNix.Common.Collections.Generic
{
    public class MultipleEntryHashList<T> : ICollection<T>
    {
        /// <summary>
        /// Bucket count, fixed for the life of the instance; it must be positive, since zero makes
        /// the modulo in GetArrayIndex throw.
        /// </summary>
        private readonly int _arraySize;
        private readonly List<T>[] _list;
        /// <summary>
        /// Decides both the bucket and the exact-match filter; items that are equal by default
        /// equality must get the same value, or Contains and Remove search the wrong bucket.
        /// </summary>
        private readonly Func<T, int> _hashCodeProvider;
        #region Constructors

        public MultipleEntryHashList() : this(256, DefaultHashCodeProvider) { }

        public MultipleEntryHashList(int arraySize) : this(arraySize, DefaultHashCodeProvider) { }

        public MultipleEntryHashList(Func<T, int> hashCodeProvider) : this(256, hashCodeProvider) { }

        public MultipleEntryHashList(int arraySize, Func<T, int> hashCodeProvider)
        {
            if (hashCodeProvider == null) throw new ArgumentNullException("hashCodeProvider");
            _arraySize = arraySize;
            _list = new List<T>[_arraySize];
            _hashCodeProvider = hashCodeProvider;
            for (int x = 0; x < _arraySize; x++) { _list[x] = null; }
        }

        #endregion

        #region Support for MultipleEntryHashList

        private static int DefaultHashCodeProvider(T item) { return item.GetHashCode(); }

        /// <summary>
        /// This is an iterator, so even the bucket lookup waits until enumeration starts. The hash
        /// filter is needed because a bucket mixes hashes: with 256 buckets, hashes 5 and 261 both
        /// land in bucket 5, and a query for 5 yields only the first group.
        /// </summary>
        public IEnumerable<T> AllEntriesForStorageHashCode(int storageHashCode)
        {
            var arrayIndex = GetArrayIndex(storageHashCode);
            if (_list[arrayIndex] != null)
            {
                foreach (T item in from entry in _list[arrayIndex]
                                   where _hashCodeProvider(entry) == storageHashCode
                                   select entry)
                {
                    yield return item;
                }
            }
        }

        /// <summary>
        /// Unlike the overload above, match is checked for null at once; the query itself still
        /// runs lazily.
        /// </summary>
        public IEnumerable<T> AllEntriesForStorageHashCode(int storageHashCode, Predicate<T> match)
        {
            if (match == null) throw new ArgumentNullException("match");
            var arrayIndex = GetArrayIndex(storageHashCode);
            if (_list[arrayIndex] != null)
            {
                return from entry in _list[arrayIndex]
                        where _hashCodeProvider(entry) == storageHashCode && match(entry)
                        select entry;
            }
            return Enumerable.Empty<T>();
        }

        /// <summary>
        /// Returns default(T) when nothing matches, which looks the same as a stored default value.
        /// </summary>
        public T FirstEntryForStorageHashCode(int storageHashCode, Predicate<T> match)
        {
            if (match == null) throw new ArgumentNullException("match");
            var arrayIndex = GetArrayIndex(storageHashCode);
            if (_list[arrayIndex] != null)
            {
                return (
                        from entry in _list[arrayIndex]
                        where _hashCodeProvider(entry) == storageHashCode && match(entry)
                        select entry
                       ).FirstOrDefault();
            }
            return default(T);
        }

        /// <summary>
        /// C# remainder keeps the sign of the dividend, so a negative result is flipped: hash -7
        /// with 4 buckets gives -3, then 3.
        /// </summary>
        private int GetArrayIndex(T item)
        {
            int arrayIndex = _hashCodeProvider(item) % _arraySize;
            if (arrayIndex < 0) arrayIndex *= -1;
            return arrayIndex;
        }

        private int GetArrayIndex(int storageHashCode)
        {
            int arrayIndex = storageHashCode % _arraySize;
            if (arrayIndex < 0) arrayIndex *= -1;
            return arrayIndex;
        }
        #endregion

        #region ICollection<T> Members
        /// <summary>
        /// There is no duplicate check, so equal items are all stored and each one counts toward
        /// Count.
        /// </summary>
        public void Add(T item)
        {
            int arrayIndex = GetArrayIndex(item);
            if (_list[arrayIndex] == null) { _list[arrayIndex] = new List<T>(); }
            _list[arrayIndex].Add(item);
            Count++;
        }

        /// <summary>
        /// Setting each slot to null releases its list, and the next Add into that bucket creates a
        /// new one.
        /// </summary>
        public void Clear()
        {
            for (int arrayIndex = 0; arrayIndex < _arraySize; arrayIndex++)
            {
                if (_list[arrayIndex] != null)
                {
                    _list[arrayIndex].Clear();
                    _list[arrayIndex] = null;
                }
            }
            Count = 0;
        }

        public bool Contains(T item)
        {
            int arrayIndex = GetArrayIndex(item);
            if (_list[arrayIndex] != null)
            {
                return _list[arrayIndex].Contains(item);
            }
            return false;
        }

        /// <summary>
        /// Copies in enumeration order, and List&lt;T&gt;.CopyTo supplies the bounds checks.
        /// </summary>
        public void CopyTo(T[] array, int arrayIndex)
        {
            List<T> tempList = new List<T>();
            foreach (T item in this) { tempList.Add(item); }
            tempList.CopyTo(array, arrayIndex);
        }

        public int Count { get; private set; }

        public bool IsReadOnly
        {
            get { return false; }
        }

        /// <summary>
        /// Removes only the first equal item; an emptied bucket stays allocated, and the enumerator
        /// skips it.
        /// </summary>
        public bool Remove(T item)
        {
            int arrayIndex = GetArrayIndex(item);
            if (_list[arrayIndex] != null)
            {
                if (_list[arrayIndex].Remove(item))
                {
                    Count--;
                    return true;
                }
                return false;
            }
            return false;
        }
        #endregion

        #region IEnumerable<T> Members

        public IEnumerator<T> GetEnumerator() { return new Enumerator(this); }

        #endregion

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return new Enumerator(this); }

        #endregion

        #region Enumerator
        public sealed class Enumerator : IEnumerator<T>
        {
            private int _arrayOffset;
            private int _listOffset;
            private readonly MultipleEntryHashList<T> _list;

            public Enumerator(MultipleEntryHashList<T> list)
            {
                _list = list;
                Reset();
            }

            #region IEnumerator<T> Members

            public T Current
            {
                // Valid only after MoveNext has returned true; _listOffset is the bucket and
                // _arrayOffset the position inside it.
                get { return _list._list[_listOffset][_arrayOffset]; }
            }

            #endregion
            ~Enumerator() { Dispose(false); }

            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }

            public void Dispose(bool disposing) { if (disposing) { Reset(); } }

            #region IEnumerator Members

            #region IEnumerator Members

            object System.Collections.IEnumerator.Current
            {
                get { return Current; }
            }

            #endregion

            /// <summary>
            /// Finds the first bucket at or after currentOffset that holds an item, or returns -1
            /// when none is left.
            /// </summary>
            private int NextArrayIndex(int currentOffset)
            {
                for (int x = currentOffset; x < _list._arraySize; x++)
                {
                    if (_list._list[x] != null && _list._list[x].Count > 0) return x;
                }
                return -1;
            }

            /// <summary>
            /// Steps forward within the current bucket; when that bucket is null or used up, it
            /// jumps to the next non-empty bucket at item 0. With items only in buckets 0 and 3,
            /// bucket 0's items come first, then bucket 3's.
            /// </summary>
            public bool MoveNext()
            {
                _arrayOffset++;
                bool resetArrayOffset = false;
                if (_list._list[_listOffset] == null)
                {
                    resetArrayOffset = true;
                }
                else if (_arrayOffset >= _list._list[_listOffset].Count)
                {
                    resetArrayOffset = true;
                }
                if (resetArrayOffset)
                {
                    int tempOffset = NextArrayIndex(_listOffset + 1);
                    if (tempOffset == -1)
                    {
                        return false;
                    }
                    _listOffset = tempOffset;
                    _arrayOffset = 0;
                    return true;
                }
                return true;
            }

            /// <summary>
            /// Starting at item -1 of bucket 0 lets the first MoveNext land on item 0, or move past
            /// bucket 0 if it is null or empty.
            /// </summary>
            public void Reset()
            {
                _arrayOffset = -1;
                _listOffset = 0;
            }
            #endregion
        }

        #endregion
    }
}
