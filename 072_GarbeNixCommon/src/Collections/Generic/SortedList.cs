using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.Common.Collections.Generic
{
    /// <summary>
    /// Object to allow you to keep a list sorted. It is important to note that the method given to IndexOf might not return the correct index.
    /// <see cref="ReferenceTypeSortedList{T}"/> is the correct index, though.
    /// </summary>
    /// <typeparam name="T">Type to keep sorted.</typeparam>
    public abstract class SortedList<T> : ICollection<T>
    {
        /// <summary>
        /// Decides what counts as the same item for IndexOf, Contains and Remove.
        /// </summary>
        protected abstract int IndexOfInternal(T item);

        /// <summary>
        /// The List used to maintain order.
        /// </summary>
        private readonly List<T> _orderedItems = new List<T>();

        /// <summary>
        /// The comparer being used by table.
        /// </summary>
        private IComparer<T> _comparer = Comparer<T>.Default;

        /// <summary>
        /// Initializes a new instance of the <see cref="SortedList{T}"/> class.
        /// </summary>
        protected SortedList()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SortedList{T}"/> class.
        /// </summary>
        /// <param name="comparer">The comparer.</param>
        protected SortedList(IComparer<T> comparer)
        {
            _comparer = comparer;
        }

        /// <summary>
        /// Gets or sets the comparer this list uses.
        /// </summary>
        /// <value>The comparer.</value>
        public IComparer<T> Comparer
        {
            get
            {
                return _comparer;
            }

            // A new comparer re-sorts the list so binary searches stay valid; assigning the same
            // instance does nothing.
            set
            {
                if (!ReferenceEquals(_comparer, value))
                {
                    _comparer = value;
                    Sort();
                }
            }
        }

        /// <summary>
        /// Gets the count.
        /// </summary>
        /// <value>The count.</value>
        public int Count
        {
            get
            {
                return _orderedItems.Count;
            }
        }

        /// <summary>
        /// Gets the <see cref="T"/> at the specified index; Does not allow setting of the items.
        /// </summary>
        public T this[int index]
        {
            get
            {
                return _orderedItems[index];
            }
        }

        /// <summary>
        /// Removes the T at the specified index.
        /// </summary>
        /// <param name="index">The index of the item to remove.</param>
        public void RemoveAt(int index)
        {
            _orderedItems.RemoveAt(index);
        }

        /// <summary>
        /// Returns the index of the item.
        /// </summary>
        /// <param name="item">The item to search for.</param>
        /// <returns>Index where item is found, -1 if not found.</returns>
        public int IndexOf(T item)
        {
            return IndexOfInternal(item);
        }

        /// <summary>
        /// Add a new T to the list, which will automatically place the object in the correct spot.
        /// </summary>
        /// <param name="item">The new item.</param>
        /// <param name="index">The index of the new item's position.</param>
        public void Add(T item, out int index)
        {
            index = Add(item);
        }

        public void AddRange(IEnumerable<T> items)
        {
            if (items == null)
            {
                throw new ArgumentNullException("items");
            }

            foreach (var item in items)
            {
                Add(item);
            }
        }

        /// <summary>
        /// Needed only if items change in ways that affect their order, because Add assumes the
        /// list is already sorted.
        /// </summary>
        public void Sort()
        {
            _orderedItems.Sort(_comparer);
        }

        /// <summary>
        /// Implements the ICollection interface method, won't return index of item added.
        /// </summary>
        /// <param name="newItem">The item.</param>
        void ICollection<T>.Add(T newItem)
        {
            Add(newItem);
        }

        /// <summary>
        /// Add a new T to the list, which will automatically place the object in the correct spot.
        /// </summary>
        /// <param name="newItem">The new item.</param>
        public int Add(T newItem)
        {
            // Equal items may already be present; the new one goes at whichever equal position the
            // search finds, so duplicates are kept.
            var index = _orderedItems.BinarySearch(newItem, _comparer);

            if (index < 0)
            {
                // A negative result is the complement of the insertion point; for example, -3
                // becomes 2.
                index = ~index;
            }

            InsertNewOrderedItem(index, newItem);
            return index;
        }

        private void InsertNewOrderedItem(int newItemIndex, T newItem)
        {
            _orderedItems.Insert(newItemIndex, newItem);
        }

        /// <summary>
        /// Searches for the index of the given item.
        /// </summary>
        /// <param name="item">The item to search for.</param>
        /// <returns>Location of item in the list, or the inverse of where the item should go.</returns>
        public int BinarySearch(T item)
        {
            // Uses Comparer, so the result agrees with the list order.
            return _orderedItems.BinarySearch(item, _comparer);
        }

        /// <summary>
        /// Turns item on or off in the list. If it removes the item, it won't broadcast the OldItems.
        /// </summary>
        /// <param name="item">The item.</param>
        public void Negate(T item)
        {
            // Also uses Comparer. When the item is found it is removed, and otherwise
            // it is inserted, so calling this twice undoes the first call.
            var index = _orderedItems.BinarySearch(item, _comparer);
            if (index < 0)
            {
                index = ~index;
                InsertNewOrderedItem(index, item);
            }
            else
            {
                _orderedItems.RemoveAt(index);
            }
        }

        /// <summary>
        /// Gets the ordered list.
        /// </summary>
        /// <value>The ordered list.</value>
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists", Justification = "Child classes need to be able to call BinarySearch which is not present in IList.")]
        protected List<T> OrderedList
        {
            get
            {
                return _orderedItems;
            }
        }

        #region IList<T> Members

        /// <summary>
        /// Get IEnumerator implementation.
        /// </summary>
        /// <returns>Returns an IEnumerator.</returns>
        public IEnumerator<T> GetEnumerator()
        {
            return _orderedItems.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _orderedItems.GetEnumerator();
        }

        #endregion

        #region Implementation of ICollection<T>

        /// <summary>
        /// Removes all items from the <see cref="T:System.Collections.Generic.ICollection`1"/>.
        /// </summary>
        /// <exception cref="T:System.NotSupportedException">
        /// The <see cref="T:System.Collections.Generic.ICollection`1"/> is read-only. 
        /// </exception>
        public void Clear()
        {
            _orderedItems.Clear();
        }

        /// <summary>
        /// Determines whether the <see cref="T:System.Collections.Generic.ICollection`1"/> contains a specific value.
        /// </summary>
        /// <returns>
        /// true if <paramref name="item"/> is found in the <see cref="T:System.Collections.Generic.ICollection`1"/>; otherwise, false.
        /// </returns>
        /// <param name="item">The object to locate in the <see cref="T:System.Collections.Generic.ICollection`1"/>.</param>
        public bool Contains(T item)
        {
            return IndexOfInternal(item) != -1;
        }

        /// <summary>
        /// Copies to.
        /// </summary>
        /// <param name="array">The array.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        public void CopyTo(T[] array, int arrayIndex)
        {
            _orderedItems.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Gets a value indicating whether this instance is read only.
        /// </summary>
        /// <value>
        ///     <c>true</c> if this instance is read only; otherwise, <c>false</c>.
        /// </value>
        public bool IsReadOnly
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Removes the specified item.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns>True if item was removed, false if not found.</returns>
        public bool Remove(T item)
        {
            var index = IndexOfInternal(item);
            if (index == -1)
            {
                return false;
            }

            // Removes only the single item located by IndexOfInternal, even when duplicates exist.
            _orderedItems.RemoveAt(index);
            return true;
        }

        #endregion
    }
}
