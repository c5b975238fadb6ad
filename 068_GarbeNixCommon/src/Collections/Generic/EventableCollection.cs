using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.Collections.Generic
{
    [Serializable]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Eventable", Justification = "I even went to stack overflow for guidance on this, and FxCop decided the best alternative ('Notifiable') was also not a word. So sticking with Eventable.")]
    public class EventableCollection<T> : Collection<T>
    {
        /// <summary>
        /// When set to true, this flag: 1) suppresses the clear-related events, and 2) suppresses the added-related events.
        /// </summary>
        private bool _performingSilentSwap;

        /// <summary>
        /// Initializes a new instance of <see cref="EventableCollection{T}" />.
        /// </summary>
        public EventableCollection()
        {
        }

        /// <summary>
        /// Occurs when an item is added to a list.
        /// </summary>
        public event EventHandler<AddedEventArgs<T>> Added;

        /// <summary>
        /// Occurs once when all items are removed from a list.
        /// </summary>
        public event EventHandler<EventArgs> Cleared;

        /// <summary>
        /// Occurs before all items are removed from a list.
        /// </summary>
        public event EventHandler<EventArgs> Clearing;

        /// <summary>
        /// Occurs when an item is inserted in a list.
        /// </summary>
        public event EventHandler<AddedEventArgs<T>> Inserted;

        /// <summary>
        /// Occurs when an item is modified in a list.
        /// </summary>
        public event EventHandler<AddedEventArgs<T>> Modified;

        /// <summary>
        /// Occurs when an item is removed from a list.
        /// </summary>
        public event EventHandler<RemovedEventArgs<T>> Removed;

        /// <summary>
        /// Occurs before an item is removed from a list.
        /// </summary>
        public event EventHandler<RemovingEventArgs<T>> Removing;

        public void AddRange(IEnumerable<T> values)
        {
            // Each goes through Add, so every item raises its own Added event.
            values.Each(Add);
        }

        /// <summary>
        /// Performs a 'silent' swap of two indexes as follows:
        /// 1) Removes item at index1
        /// 2) Adds item at index1 to index2
        /// </summary>
        /// <param name="index1">The source index to swap.</param>
        /// <param name="index2">The target index to swap.</param>
        /// <remarks>In this method, the adding/removing (internal/external) event firing is suppressed until completion.</remarks>
        public void SilentSwapIndexes(int index1, int index2)
        {
            _performingSilentSwap = true;

            try
            {
                var tempItem = this[index1];

                RemoveAt(index1);

                // The index is checked after removal, so any index2 at or past the new Count appends.
                // Example: with 5 items, index2 4 or more ends up last.
                if (index2 < Count)
                {
                    Insert(index2, tempItem);
                }
                else
                {
                    Add(tempItem);
                }
            }
            finally
            {
                _performingSilentSwap = false;
            }
        }

        protected override void ClearItems()
        {
            if (!_performingSilentSwap)
            {
                Clearing.Raise(this);
            }

            base.ClearItems();

            if (!_performingSilentSwap)
            {
                Cleared.Raise(this);
            }
        }

        protected override void InsertItem(int index, T item)
        {
            // Only an insert at the end counts as Added. Any other position raises Inserted, and
            // the reported index is the one the item was placed at.
            bool isAdded = index == Count;

            base.InsertItem(index, item);

            if (_performingSilentSwap) return;

            if (isAdded)
            {
                Added.Raise(this, new AddedEventArgs<T>(item, index));
            }
            else
            {
                Inserted.Raise(this, new AddedEventArgs<T>(item, index));
            }
        }

        protected override void RemoveItem(int index)
        {
            // The item is read before removal so that the Removed handlers still get it and its
            // former index.
            var item = this[index];

            if (!_performingSilentSwap)
            {
                Removing.Raise(this, new RemovingEventArgs<T>(item));
            }

            base.RemoveItem(index);

            if (!_performingSilentSwap)
            {
                Removed.Raise(this, new RemovedEventArgs<T>(item, index));
            }
        }

        protected override void SetItem(int index, T item)
        {
            base.SetItem(index, item);

            if (!_performingSilentSwap)
            {
                // SetItem reports a replacement through AddedEventArgs, with the new item only;
                // the replaced value is not passed.
                Modified.Raise(this, new AddedEventArgs<T>(item, index));
            }
        }
    }
}
