using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;

namespace GarbeNix.Common.Collections.Generic
{
    /// <summary>
    /// Collection change details that also carry the changed key/value pairs as typed lists.
    /// </summary>
    public class NotifyKeyedCollectionChangedEventArgs<TKey, TValue> : NotifyCollectionChangedEventArgs
    {
        public NotifyKeyedCollectionChangedEventArgs(NotifyCollectionChangedAction action)
            : base(action)
        {
        }

        public NotifyKeyedCollectionChangedEventArgs(NotifyCollectionChangedAction action, KeyValuePair<TKey, TValue> changedItem)
            : base(action, changedItem)
        {
            SetChanged(action, new[] { changedItem });
        }

        public NotifyKeyedCollectionChangedEventArgs(NotifyCollectionChangedAction action, KeyValuePair<TKey, TValue> changedItem, int index)
            : base(action, changedItem, index)
        {
            SetChanged(action, new[] { changedItem });
        }

        public NotifyKeyedCollectionChangedEventArgs(NotifyCollectionChangedAction action, IList<KeyValuePair<TKey, TValue>> changedItems)
            : base(action, (IList)new List<KeyValuePair<TKey, TValue>>(changedItems))
        {
            SetChanged(action, changedItems);
        }

        public NotifyKeyedCollectionChangedEventArgs(NotifyCollectionChangedAction action, KeyValuePair<TKey, TValue> newItem, KeyValuePair<TKey, TValue> oldItem, int index)
            : base(action, newItem, oldItem, index)
        {
            NewKeyedItems = new List<KeyValuePair<TKey, TValue>> { newItem };
            OldKeyedItems = new List<KeyValuePair<TKey, TValue>> { oldItem };
        }

        public NotifyKeyedCollectionChangedEventArgs(NotifyCollectionChangedAction action, IList<KeyValuePair<TKey, TValue>> newItems, IList<KeyValuePair<TKey, TValue>> oldItems)
            : base(action, (IList)new List<KeyValuePair<TKey, TValue>>(newItems), (IList)new List<KeyValuePair<TKey, TValue>>(oldItems))
        {
            NewKeyedItems = new List<KeyValuePair<TKey, TValue>>(newItems);
            OldKeyedItems = new List<KeyValuePair<TKey, TValue>>(oldItems);
        }

        /// <summary>The pairs added or set by the change; null when the change added none.</summary>
        public IList<KeyValuePair<TKey, TValue>> NewKeyedItems { get; private set; }

        /// <summary>The pairs removed or replaced by the change; null when the change removed none.</summary>
        public IList<KeyValuePair<TKey, TValue>> OldKeyedItems { get; private set; }

        private void SetChanged(NotifyCollectionChangedAction action, IEnumerable<KeyValuePair<TKey, TValue>> items)
        {
            if (action == NotifyCollectionChangedAction.Remove)
                OldKeyedItems = new List<KeyValuePair<TKey, TValue>>(items);
            else
                NewKeyedItems = new List<KeyValuePair<TKey, TValue>>(items);
        }
    }
}
