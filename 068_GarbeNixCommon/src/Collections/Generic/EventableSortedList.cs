namespace GarbeNix.Common.Collections.Generic
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;

    using GarbeNix.Common.Helper;

    /// <summary>
    /// A sorted list that raises events when its contents change.
    /// </summary>
    /// <typeparam name="T">The type of object in the list.</typeparam>
    [System.Diagnostics.CodeAnalysis.SuppressMessage(
        "Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Eventable",
        Justification = "I even went to stack overflow for guidance on this, and FxCop decided the best alternative ('Notifiable') was also not a word. So sticking with Eventable.")]
    public class EventableSortedList<T> : IEnumerable<T> where T : class
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="EventableSortedList&lt;T&gt;"/> class.
        /// </summary>
        public EventableSortedList()
        {
            // Items are kept in a ReferenceTypeSortedList, so every read and write below goes
            // through that list's ordering.
            _list = new ReferenceTypeSortedList<T>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="EventableSortedList&lt;T&gt;"/> class.
        /// </summary>
        /// <param name="comparer">The comparer used to sort the items.</param>
        public EventableSortedList(IComparer<T> comparer)
        {
            _list = new ReferenceTypeSortedList<T>(comparer);
        }

        #endregion

        #region Instance Fields

        private readonly ReferenceTypeSortedList<T> _list;

        #endregion

        #region Events

        /// <summary>
        /// Occurs after an item has been added.
        /// </summary>
        public event EventHandler<AddedEventArgs<T>> Added;

        /// <summary>
        /// Occurs before an item is added.
        /// </summary>
        public event EventHandler<AddingEventArgs<T>> Adding;

        /// <summary>
        /// Occurs before a bulk add or remove starts.
        /// </summary>
        public event EventHandler<EventArgs> BeginBulkOperation;

        /// <summary>
        /// Occurs after the list has been cleared.
        /// </summary>
        public event EventHandler<EventArgs> Cleared;

        /// <summary>
        /// Occurs before the list is cleared.
        /// </summary>
        public event EventHandler<EventArgs> Clearing;

        /// <summary>
        /// Occurs after a bulk add or remove has finished.
        /// </summary>
        public event EventHandler<EventArgs> EndBulkOperation;

        /// <summary>
        /// Occurs after an item has been removed.
        /// </summary>
        public event EventHandler<RemovedEventArgs<T>> Removed;

        /// <summary>
        /// Occurs before an item is removed.
        /// </summary>
        public event EventHandler<RemovingEventArgs<T>> Removing;

        /// <summary>
        /// Occurs after the list has been sorted.
        /// </summary>
        public event EventHandler<EventArgs> Sorted;

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the comparer.
        /// </summary>
        /// <value>The comparer.</value>
        public IComparer<T> Comparer
        {
            get { return _list.Comparer; }
            set
            {
                // Changing the comparer reorders the existing items, so listeners get Sorted and
                // should treat any index they cached as stale.
                _list.Comparer = value;
                Sorted.Raise(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Gets the number of items.
        /// </summary>
        /// <value>The count.</value>
        public int Count
        {
            get { return _list.Count; }
        }

        /// <summary>
        /// Gets the item at the specified index.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <returns>The item.</returns>
        public T this[int index]
        {
            get { return _list[index]; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Adds the specified item.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns>The index of the item, or -1 if it was not added.</returns>
        public int Add(T item)
        {
            // An Adding handler can veto the item; when it does, nothing is stored, Added is not
            // raised and -1 is returned.
            if (!AllowAdd(item))
            {
                return -1;
            }

            int index;
            // The index reported by the inner list is the item's sorted position, which is what
            // Added handlers receive.
            _list.Add(item, out index);
            Added.Raise(this, new AddedEventArgs<T>(item, index));
            return index;
        }

        /// <summary>
        /// Adds the specified items.
        /// </summary>
        /// <param name="items">The items.</param>
        /// <returns>The number of items added.</returns>
        public int Add(IEnumerable<T> items)
        {
            // Begin and End bracket the per-item events, so listeners can hold back work until the
            // batch ends.
            BeginBulkOperation.Raise(this, EventArgs.Empty);
            try
            {
                // Count drives the lazy Add calls, so each item is added as it is counted; vetoed
                // items count as not added.
                return items.Count(item => Add(item) != -1);
            }
            finally
            {
                // EndBulkOperation is raised in finally, so a throwing handler or item still
                // closes the bracket listeners opened.
                EndBulkOperation.Raise(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Adds the specified items.
        /// </summary>
        /// <param name="items">The items.</param>
        public void AddRange(T[] items)
        {
            BeginBulkOperation.Raise(this, EventArgs.Empty);
            try
            {
                // The individual return values are dropped here, so a vetoed item is skipped
                // silently.
                items.Each(item => Add(item));
            }
            finally
            {
                EndBulkOperation.Raise(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Clears this instance.
        /// </summary>
        public void Clear()
        {
            // Clearing has no veto flag; handlers see the full list just before it is emptied.
            var clearing = Clearing;
            if (clearing != null)
            {
                clearing(this, EventArgs.Empty);
            }

            _list.Clear();
            Cleared.Raise(this, EventArgs.Empty);
        }

        /// <summary>
        /// Returns an enumerator that iterates through the list.
        /// </summary>
        /// <returns>The enumerator.</returns>
        public IEnumerator<T> GetEnumerator()
        {
            return _list.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _list.GetEnumerator();
        }

        /// <summary>
        /// Returns the index of the specified item.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns>The index.</returns>
        public int IndexOf(T item)
        {
            return _list.IndexOf(item);
        }

        /// <summary>
        /// Removes the specified item.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns><c>true</c> if the item was removed; otherwise, <c>false</c>.</returns>
        public bool Remove(T item)
        {
            // The veto is asked before the item is looked up, so a Removing handler can fire for
            // an item that is not in the list.
            if (!AllowRemove(item))
            {
                return false;
            }

            // The index is taken before removal so Removed can report where the item used to be.
            int index = _list.IndexOf(item);
            if (index < 0)
            {
                return false;
            }

            _list.RemoveAt(index);
            Removed.Raise(this, new RemovedEventArgs<T>(item, index));
            return true;
        }

        /// <summary>
        /// Removes the specified items.
        /// </summary>
        /// <param name="items">The items.</param>
        /// <returns>The number of items removed.</returns>
        public int Remove(IEnumerable<T> items)
        {
            BeginBulkOperation.Raise(this, EventArgs.Empty);
            try
            {
                // Only items actually removed are counted; vetoed or absent items give false.
                return items.Count(item => Remove(item));
            }
            finally
            {
                EndBulkOperation.Raise(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Sorts this instance.
        /// </summary>
        public void Sort()
        {
            // Sorted is raised after the reorder so handlers read the new order.
            _list.Sort();
            Sorted.Raise(this, EventArgs.Empty);
        }

        private bool AllowAdd(T item)
        {
            var adding = Adding;
            if (adding != null)
            {
                var args = new AddingEventArgs<T>(item);
                adding(this, args);
                // With several Adding handlers sharing one args object, the last handler to set
                // AllowAdd decides.
                return args.AllowAdd;
            }

            return true;
        }

        private bool AllowRemove(T item)
        {
            var removing = Removing;
            if (removing != null)
            {
                var args = new RemovingEventArgs<T>(item);
                removing(this, args);
                // With several Removing handlers sharing one args object, the last handler to set
                // AllowRemove decides.
                return args.AllowRemove;
            }

            return true;
        }

        #endregion
    }
}
