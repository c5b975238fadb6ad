using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Globalization;
using System.Linq;
using System.Threading;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.Collections.Generic
{
    /// <summary>
    /// Represents a collection of Key/Value pairs that are accessible by the key or index.
    /// </summary>
    public sealed class OrderedObservableDictionary<TKey, TValue> : IOrderedObservableDictionary<TKey, TValue>
    {
        #region fields

        // used to track whether this object has been disposed
        private bool _disposed;
        private KeyedValueCollection<TKey, KeyValuePair<TKey, TValue>> _items;

        // combined to sequentially lock resources
        private ReaderWriterLockSlim _lock;
        private bool _notifyCollectionChangedEvent;
        private HashSet<TKey> _notifyCollectionChangedEventAddedKeys;
        private HashSet<TKey> _notifyCollectionChangedEventReplacedKeys;
        private HashSet<KeyValuePair<TKey, TValue>> _notifyCollectionChangedEventRemovedItems;

        // for storing changes
        private bool _notifyCollectionResetRequired;

        #endregion

        #region constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="OrderedObservableDictionary{TKey,TValue}"/> class.
        /// </summary>
        public OrderedObservableDictionary()
        {
            Initialize();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="OrderedObservableDictionary{TKey,TValue}"/> class.
        /// </summary>
        /// <param name="comparer">
        /// The comparer to use to determine the equality of keys.
        /// </param>
        public OrderedObservableDictionary(IEqualityComparer<TKey> comparer)
        {
            Initialize(comparer);
        }

        /// <summary>
        /// Initializes a new instance of the
        /// <see cref="GarbeNix.Common.Collections.Generic.OrderedObservableDictionary{TKey,TValue}"/> class.
        /// </summary>
        /// <param name="dictionary">
        /// The dictionary to initialize from.
        /// </param>
        public OrderedObservableDictionary(IOrderedObservableDictionary<TKey, TValue> dictionary)
        {
            if (dictionary == null)
            {
                throw new ArgumentNullException("dictionary");
            }

            Initialize();

            // The source pairs are added straight into _items, so no change events are raised
            // while the dictionary is being built.
            foreach (var keyValuePair in dictionary)
            {
                _items.Add(keyValuePair);
            }
        }

        /// <summary>
        /// Initializes a new instance of the
        /// <see cref="GarbeNix.Common.Collections.Generic.OrderedObservableDictionary{TKey,TValue}"/> class.
        /// </summary>
        /// <param name="dictionary">
        /// The dictionary to initialize from.
        /// </param>
        /// <param name="comparer">
        /// The comparer to use to determine the equality of keys.
        /// </param>
        public OrderedObservableDictionary(IOrderedObservableDictionary<TKey, TValue> dictionary,
                                           IEqualityComparer<TKey> comparer)
        {
            if (dictionary == null)
            {
                throw new ArgumentNullException("dictionary");
            }

            Initialize(comparer);

            foreach (var keyValuePair in dictionary)
            {
                _items.Add(keyValuePair);
            }
        }

        #endregion

        #region destructors

        /// <summary>
        /// The finalizer passes false, so it does not dispose the lock.
        /// </summary>
        ~OrderedObservableDictionary()
        {
            Dispose(false);
        }

        #endregion

        #region Events

        /// <summary>
        /// Occurs when changes are made to the collection.
        /// </summary>
        public event NotifyCollectionChangedEventHandler CollectionChanged;


        /// <summary>
        /// Occurs when there are changes to the dictionaries keyed collection.
        /// </summary>
        public event EventHandler<NotifyKeyedCollectionChangedEventArgs<TKey, TValue>> KeyedCollectionChanged;

        #endregion

        #region Properties

        /// <summary>
        /// Gets the IEqualityComparer that is used to determine equality of keys for the dictionary.
        /// </summary>
        public IEqualityComparer<TKey> Comparer { get; private set; }

        private void SetComparer(IEqualityComparer<TKey> value)
        {
            Comparer = value;
        }

        /// <summary>
        ///Gets the number of key/value pairs contained in the dictionary.
        /// </summary>
        /// <returns>
        ///The number of key/value pairs contained in the dictionary.
        ///</returns>
        public int Count
        {
            get { return _items.Count; }
        }

        /// <summary>
        /// Gets a value indicating whether the dictionary is read-only.
        /// </summary>
        public bool IsReadOnly
        {
            get { return false; }
        }

        /// <summary>
        /// Gets an <see cref="Generic.ICollection{TKey}" /> containing the keys of the <see cref="IDictionary" />.
        /// </summary>
        public ICollection<TKey> Keys
        {
            // Returns a new list on each call. Later changes to the dictionary do not show up in a
            // list already returned.
            get { return _items.Select(i => i.Key).ToList(); }
        }

        /// <summary>
        /// Gets an <see cref="Generic.ICollection{TValue}" /> containing the values of the <see cref="IDictionary" />.
        /// </summary>
        public ICollection<TValue> Values
        {
            // Like Keys, this returns a snapshot list that is built on every call.
            get { return _items.Select(i => i.Value).ToList(); }
        }

        #endregion

        #region Explict Interface Implementations

        int ICollection<KeyValuePair<TKey, TValue>>.Count
        {
            get { return _items.Count; }
        }

        int ICollection.Count
        {
            get { return ((ICollection) _items).Count; }
        }

        bool IDictionary.IsFixedSize
        {
            get { return false; }
        }

        bool ICollection<KeyValuePair<TKey, TValue>>.IsReadOnly
        {
            get { return false; }
        }

        bool IDictionary.IsReadOnly
        {
            get { return false; }
        }

        bool ICollection.IsSynchronized
        {
            get { return ((ICollection) _items).IsSynchronized; }
        }

        ICollection<TKey> IDictionary<TKey, TValue>.Keys
        {
            get { return Keys; }
        }

        ICollection IDictionary.Keys
        {
            get { return (ICollection) Keys; }
        }

        object ICollection.SyncRoot
        {
            get { return ((ICollection) _items).SyncRoot; }
        }

        ICollection<TValue> IDictionary<TKey, TValue>.Values
        {
            get { return Values; }
        }

        ICollection IDictionary.Values
        {
            get { return (ICollection) Values; }
        }

        #endregion

        #region indexers

        /// <summary>
        ///Gets or sets the <typeparamref name="TValue"/> with the specified key.
        /// </summary>
        /// <param name="key">
        /// The key to retrieve the value for.
        /// </param>
        /// <returns>
        /// The value associated with the specific key.
        /// </returns>
        public TValue this[TKey key]
        {
            get { return GetValue(key); }
            set { SetValue(key, value); }
        }

        /// <summary>
        /// Gets or sets the <typeparamref name="TValue"/> with the specified index.
        /// </summary>
        /// <param name="index">
        /// The index to retrieve the value for.
        /// </param>
        public TValue this[int index]
        {
            get { return GetItem(index).Value; }
            set { SetItem(index, value); }
        }

        #region Explictit Interface Indexers

        TValue IDictionary<TKey, TValue>.this[TKey key]
        {
            get { return this[key]; }
            set { this[key] = value; }
        }

        object IOrderedDictionary.this[int index]
        {
            get { return this[index]; }
            // The casts throw InvalidCastException when the key or value is not of the generic
            // type.
            set { this[index] = (TValue) value; }
        }

        object IDictionary.this[object key]
        {
            get { return this[(TKey) key]; }
            set { this[(TKey) key] = (TValue) value; }
        }

        #endregion

        #endregion

        #region methods

        /// <summary>
        /// Adds the specified key and value to the dictionary.
        /// </summary>
        /// <param name="key">
        /// The key of the element to add.
        /// </param>
        /// <param name="value">
        /// The value of the element to add. The value can be null for reference types.
        /// </param>
        public void Add(TKey key, TValue value)
        {
            if (ContainsKey(key))
            {
                throw new InvalidOperationException("An attempt was made to insert a key into the dictionary that has " +
                                                    "already been added.");
            }

            var keyValuePair = new KeyValuePair<TKey, TValue>(key, value);
            // The index is read before the add, so it is the position of the new entry. For
            // example, with 3 entries the new pair lands at index 3.
            var index = _items.Count;

            _items.Add(keyValuePair);

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(
                NotifyCollectionChangedAction.Add,
                keyValuePair,
                index
                );

            OnCollectionChanged(eventArgs);
        }


        /// <summary>
        /// Adds a collection of elements to the dictionary.
        /// </summary>
        /// <param name="items">
        /// The items to add.
        /// </param>
        public void AddRange(IEnumerable<KeyValuePair<TKey, TValue>> items)
        {
            if (items == null)
            {
                throw new ArgumentNullException("items");
            }

            bool severalAdded = false;
            // The input is copied first so it is enumerated only once. If a duplicate key throws
            // partway through, the items before it stay added and no event is raised.
            List<KeyValuePair<TKey, TValue>> newItems = items.ToList();
            foreach (var newItem in newItems)
            {
                if (ContainsKey(newItem.Key))
                {
                    throw new InvalidOperationException("An attempt was made to insert a key into the dictionary that has " +
                                                        "already been added.");
                }

                _items.Add(newItem);
                severalAdded = true;
            }

            // An empty input raises no event.
            if (!severalAdded) return;

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(
                NotifyCollectionChangedAction.Add, newItems
                );

            OnCollectionChanged(eventArgs);
        }

        /// <summary>
        /// Begins a read transaction using the current dictionary.
        /// </summary>
        public IDisposable BeginReadTransaction()
        {
            // The dispose handler is attached before the lock is requested. If the wait times out,
            // the exception is thrown and the disposable is never handed back.
            var disposable = new NotifyingDisposable();
            disposable.Disposing += HandleDispose;

            // The call waits up to 10000 ms, which is 10 seconds, for the read lock and then
            // throws TimeoutException.
            if (!_lock.TryEnterReadLock(10000))
            {
                throw new TimeoutException("The current transaction has timed out due to inactivity");
            }

            return disposable;
        }

        /// <summary>
        /// Begins a write transaction from this collection.
        /// </summary>
        public IDisposable BeginWriteTransaction()
        {
            var disposable = new NotifyingDisposable();
            disposable.Disposing += HandleDispose;

            // This call waits for the write lock with the same 10 second limit. Because the lock
            // uses NoRecursion, a thread that already holds a lock on this dictionary cannot enter
            // it here.
            if (!_lock.TryEnterWriteLock(10000))
            {
                throw new TimeoutException("The current transaction has timed out due to inactivity");
            }

            // Each write transaction starts with empty sets. OnCollectionChanged writes into them
            // while the write lock is held.
            _notifyCollectionChangedEventAddedKeys = new HashSet<TKey>();
            _notifyCollectionChangedEventReplacedKeys = new HashSet<TKey>();
            _notifyCollectionChangedEventRemovedItems = new HashSet<KeyValuePair<TKey, TValue>>();

            return disposable;
        }

        /// <summary>
        /// Removes all items from the dictionary.
        /// </summary>
        public void Clear()
        {
            _items.Clear();

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(NotifyCollectionChangedAction.Reset);
            OnCollectionChanged(eventArgs);
        }

        /// <summary>
        /// Determines if a key exists within the collection.
        /// </summary>
        /// <param name="key">
        /// The key to check for.
        /// </param>
        public bool ContainsKey(TKey key)
        {
            return _items.Contains(key);
        }

        /// <summary>
        /// Determines if a value exists within the dictionary.
        /// </summary>
        /// <param name="value">
        /// The value to check for.
        /// </param>
        public bool ContainsValue(TValue value)
        {
            // Builds a snapshot of all values and scans it, so the cost grows linearly with Count.
            return Values.Contains(value);
        }

        /// <summary>
        /// Determines if a value exists within the dictionary.
        /// </summary>
        /// <param name="value">
        /// The value to check for.
        /// </param>
        /// <param name="comparer">
        /// The <see cref="Generic.IEqualityComparer{TValue}" /> used to compare
        /// values within the dictionary.
        /// </param>
        public bool ContainsValue(TValue value, IEqualityComparer<TValue> comparer)
        {
            return Values.Contains(value, comparer);
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>
        /// A <see cref="Generic.IEnumerator{TKey}" /> of <see cref="System.Collections.Generic.KeyValuePair{TKey, TValue}"/> that can be used to
        /// iterate through the collection.
        /// </returns>
        public IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator()
        {
            return _items.GetEnumerator();
        }

        /// <summary>
        /// Gets the element at the specified index of the dictionary.
        /// </summary>
        /// <param name="index">
        /// The index of the element to retrieve.
        /// </param>
        public KeyValuePair<TKey, TValue> GetItem(int index)
        {
            if (index < 0 || index >= _items.Count)
            {
                throw new ArgumentOutOfRangeException(string.Format(CultureInfo.CurrentCulture,
                                                                    "The index '{0}' must be within the bounds of the dictionary.",
                                                                    index));
            }

            return _items[index];
        }

        /// <summary>
        /// Gets the value at the specified key.
        /// </summary>
        /// <param name="key">
        /// The key to retrieve the value for.
        /// </param>
        /// <returns>
        /// The value at the specified key.
        /// </returns>
        public TValue GetValue(TKey key)
        {
            if (!ContainsKey(key))
            {
                throw new ArgumentException(string.Format(
                    CultureInfo.CurrentCulture,
                    "The dictionary does not contain an item with the key '{0}'.",
                    key));
            }

            return _items[key].Value;
        }

        /// <summary>
        /// Gets the index of the item within the dictionary.
        /// </summary>
        /// <param name="key">
        /// The key of the item.
        /// </param>
        public int IndexOf(TKey key)
        {
            if (ContainsKey(key))
            {
                // Finds the stored pair by key and then looks up its position.
                return _items.IndexOf(_items[key]);
            }

            return -1;
        }

        /// <summary>
        /// Inserts the specified <paramref name="key"/> and <paramref name="value"/> pair at the specified
        /// <paramref name="index"/>.
        /// </summary>
        /// <param name="index">
        /// The index of the item to insert.
        /// </param>
        /// <param name="key">
        /// The key of the element to add.
        /// </param>
        /// <param name="value">
        /// The value of the element to add.
        /// </param>
        public void Insert(int index, TKey key, TValue value)
        {
            KeyValuePair<TKey, TValue> item = new KeyValuePair<TKey, TValue>(key, value);

            _items.Insert(index, item);

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(
                NotifyCollectionChangedAction.Add, item, index
                );

            OnCollectionChanged(eventArgs);
        }


        /// <summary>
        /// Removes the value with the specified key from the dictionary.
        /// </summary>
        /// <param name="key">
        /// The key of the element to remove.
        /// </param>
        /// <returns>
        /// True if the key exists and the item was removed or false.
        /// </returns>
        public bool Remove(TKey key)
        {
            if (!ContainsKey(key))
            {
                return false;
            }

            var currentItem = _items[key];
            var result = _items.Remove(key);

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(
                NotifyCollectionChangedAction.Remove, currentItem
                );

            OnCollectionChanged(eventArgs);

            return result;
        }


        /// <summary>
        /// Removes the element at the specified index of the dictionary.
        /// </summary>
        /// <param name="index">
        /// The index of the item to remove.
        /// </param>
        public void RemoveAt(int index)
        {
            if (index < 0 || index >= _items.Count)
            {
                throw new ArgumentOutOfRangeException(string.Format(CultureInfo.CurrentCulture,
                                                                    "The index '{0}' must be within the bounds of the dictionary.",
                                                                    index));
            }

            KeyValuePair<TKey, TValue> currentItem = _items[index];
            _items.RemoveAt(index);

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>
                (NotifyCollectionChangedAction.Remove, currentItem, index);

            OnCollectionChanged(eventArgs);
        }

        /// <summary>
        /// Removes the a collection elements from the dictionary.
        /// </summary>
        /// <param name="items">
        /// The items to remove.
        /// </param>
        public void RemoveRange(IEnumerable<KeyValuePair<TKey, TValue>> items)
        {
            if (items == null)
            {
                throw new ArgumentNullException("items");
            }

            // Each pair is removed only if both its key and its value match. ToList runs the
            // removals at this point and keeps only the pairs that were actually removed.
            var removed = items.Select(item => new {pair = item, removed = _items.Remove(item)})
                .Where(item => item.removed)
                .Select(item => item.pair).ToList();

            // If nothing matched, no event is raised.
            if (!removed.Any()) return;

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>
                (NotifyCollectionChangedAction.Remove, removed);

            OnCollectionChanged(eventArgs);
        }

        /// <summary>
        /// Overwrites the collection with the new key value pairs.
        /// </summary>
        /// <param name="keyValuePairs">
        /// The new key value pairs to overwrite the collection with.
        /// </param>
        public void ResetCollection(IEnumerable<KeyValuePair<TKey, TValue>> keyValuePairs)
        {
            if (keyValuePairs == null)
            {
                throw new ArgumentNullException("keyValuePairs");
            }

            // A new collection is built with the same comparer and swapped in only after it is
            // filled, so an exception while adding leaves the current items in place.
            var newItems = Comparer != null
                          ? new KeyedValueCollection<TKey, KeyValuePair<TKey, TValue>>(x => x.Key, Comparer)
                          : new KeyedValueCollection<TKey, KeyValuePair<TKey, TValue>>(x => x.Key);

            foreach (KeyValuePair<TKey, TValue> pair in keyValuePairs)
            {
                newItems.Add(pair);
            }

            _items = newItems;

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(NotifyCollectionChangedAction.Reset);
            OnCollectionChanged(eventArgs);
        }

        /// <summary>
        /// Sets the item at the specified index.
        /// </summary>
        /// <param name="index">
        /// The index to set.
        /// </param>
        /// <param name="value">
        /// The value to set.
        /// </param>
        public void SetItem(int index, TValue value)
        {
            if (index < 0 || index >= _items.Count)
            {
                throw new ArgumentOutOfRangeException(string.Format(CultureInfo.CurrentCulture,
                                                                    "The specified index '{0}' must be within the bounds or the dictionary.",
                                                                    index));
            }

            var oldItem = _items[index];
            // The key at this position is kept and only its value is replaced.
            var item = new KeyValuePair<TKey, TValue>(_items[index].Key, value);
            _items[index] = item;

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>
                (NotifyCollectionChangedAction.Replace, item, oldItem, index);

            OnCollectionChanged(eventArgs);
        }

        /// <summary>
        /// Sets the value with the specified key.
        /// </summary>
        /// <param name="key">
        /// The key of the value to set.
        /// </param>
        /// <param name="value">
        /// The value to set.
        /// </param>
        public void SetValue(TKey key, TValue value)
        {
            SetValue(key, value, true);
        }

        /// <summary>
        /// Sorts the keys within the dictionary in ascending order.
        /// </summary>
        public void SortKeys()
        {
            _items.SortKeys();

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(NotifyCollectionChangedAction.Reset);
            OnCollectionChanged(eventArgs);
        }

        /// <summary>
        /// Sorts the keys within the collection based on the specified <paramref name="comparer"/>.
        /// </summary>
        /// <param name="comparer">
        /// The comparer to sort the keys with.
        /// </param>
        public void SortKeys(IComparer<TKey> comparer)
        {
            _items.SortKeys(comparer);

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(NotifyCollectionChangedAction.Reset);
            OnCollectionChanged(eventArgs);
        }

        /// <summary>
        /// Sorts the keys within the collection based on the specified <paramref name="comparison"/>.
        /// </summary>
        /// <param name="comparison">
        /// The comparison to sort the keys with.
        /// </param>
        public void SortKeys(Comparison<TKey> comparison)
        {
            _items.SortKeys(comparison);

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(NotifyCollectionChangedAction.Reset);
            OnCollectionChanged(eventArgs);
        }

        /// <summary>
        /// Sorts the values within the dictionary in ascending order.
        /// </summary>
        public void SortValues()
        {
            // Comparer<TValue>.Default throws InvalidOperationException during the sort if TValue
            // does not implement IComparable.
            Comparer<TValue> comparer = Comparer<TValue>.Default;
            SortValues(comparer);
        }

        /// <summary>
        /// Sorts the values with the specified comparer.
        /// </summary>
        /// <param name="comparer">
        /// The comparer.
        /// </param>
        public void SortValues(IComparer<TValue> comparer)
        {
            _items.Sort(delegate(KeyValuePair<TKey, TValue> x, KeyValuePair<TKey, TValue> y)
                        {
                            return comparer.Compare(x.Value, y.Value);
                        });

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(NotifyCollectionChangedAction.Reset);
            OnCollectionChanged(eventArgs);
        }

        /// <summary>
        /// Sorts the values.
        /// </summary>
        /// <param name="comparison">
        /// The comparison.
        /// </param>
        public void SortValues(Comparison<TValue> comparison)
        {
            _items.Sort((x, y) => comparison(x.Value, y.Value));

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(NotifyCollectionChangedAction.Reset);
            OnCollectionChanged(eventArgs);
        }

        /// <summary>
        /// Gets the value associated with the specified key.
        /// </summary>
        /// <param name="key">
        /// The key of the value to get.
        /// </param>
        /// <param name="value">
        /// When this method returns, contains the value associated with the specified key, if the key is found;
        /// otherwise, the default value for the type of the <paramref name="value"/> parameter. This parameter is
        /// passed uninitialized.
        /// </param>
        /// <returns>
        /// true if the <see cref="T:System.Collections.Generic.IDictionary`2"/> contains an element with the
        /// specified key; otherwise, false.
        /// </returns>
        public bool TryGetValue(TKey key, out TValue value)
        {
            if (_items.Contains(key))
            {
                value = _items[key].Value;
                return true;
            }

            value = default(TValue);
            return false;
        }

        /// <summary>
        /// Updates the dictionary with a range of items.
        /// </summary>
        /// <param name="items">
        /// The items to update.
        /// </param>
        public void UpdateRange(IEnumerable<KeyValuePair<TKey, TValue>> items)
        {
            if (items == null)
            {
                throw new ArgumentNullException("items");
            }

            List<KeyValuePair<TKey, TValue>> newItems = items.ToList();
            List<KeyValuePair<TKey, TValue>> oldItems = new List<KeyValuePair<TKey, TValue>>();
            List<KeyValuePair<TKey, TValue>> updatedItems = new List<KeyValuePair<TKey, TValue>>();
            int index;
            for (index = 0; index < newItems.Count; index++)
            {
                KeyValuePair<TKey, TValue> newItem = newItems[index];
                // A missing key throws KeyNotFoundException, but the items handled before it stay
                // updated and no event is raised for them.
                if (!ContainsKey(newItem.Key))
                {
                    throw new KeyNotFoundException(
                        string.Format(CultureInfo.CurrentCulture,
                                      "The dictionary does not contain an item with the key '{0}'. ", newItem.Key));
                }

                KeyValuePair<TKey, TValue> oldItem = _items[newItem.Key];
                // Equals here is object.Equals, so entries whose value is unchanged are skipped.
                // If every value is unchanged, no event is raised.
                if (!Equals(oldItem.Value, newItem.Value))
                {
                    SetValue(newItem.Key, newItem.Value, false);

                    oldItems.Add(newItem);
                    updatedItems.Add(oldItem);
                }
            }

            // Both lists grow together, so this returns only when no value actually changed.
            if (!oldItems.Any() && !updatedItems.Any())
                return;

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(
                NotifyCollectionChangedAction.Replace, oldItems, updatedItems
                );

            OnCollectionChanged(eventArgs);
        }

        #region explict interface implemenations

        void IDictionary<TKey, TValue>.Add(TKey key, TValue value)
        {
            Add(key, value);
        }

        void ICollection<KeyValuePair<TKey, TValue>>.Add(KeyValuePair<TKey, TValue> item)
        {
            _items.Add(item);

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(
                NotifyCollectionChangedAction.Add, item
                );

            OnCollectionChanged(eventArgs);
        }

        void IDictionary.Add(object key, object value)
        {
            Add((TKey) key, (TValue) value);
        }

        void ICollection<KeyValuePair<TKey, TValue>>.Clear()
        {
            _items.Clear();

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(NotifyCollectionChangedAction.Reset);
            OnCollectionChanged(eventArgs);
        }

        void IDictionary.Clear()
        {
            Clear();
        }

        bool ICollection<KeyValuePair<TKey, TValue>>.Contains(KeyValuePair<TKey, TValue> item)
        {
            return _items.Contains(item);
        }

        bool IDictionary.Contains(object key)
        {
            return _items.Contains((TKey) key);
        }

        bool IDictionary<TKey, TValue>.ContainsKey(TKey key)
        {
            return ContainsKey(key);
        }

        void ICollection<KeyValuePair<TKey, TValue>>.CopyTo(KeyValuePair<TKey, TValue>[] array, int index)
        {
            _items.CopyTo(array, index);
        }

        void ICollection.CopyTo(Array array, int index)
        {
            ((ICollection) _items).CopyTo(array, index);
        }

        IEnumerator<KeyValuePair<TKey, TValue>> IEnumerable<KeyValuePair<TKey, TValue>>.GetEnumerator()
        {
            return GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        IDictionaryEnumerator IOrderedDictionary.GetEnumerator()
        {
            // This enumerator is used by the non-generic interfaces, which expect
            // IDictionaryEnumerator entries. The generic GetEnumerator returns the pairs directly.
            return new DictionaryEnumerator<TKey, TValue>(this);
        }

        IDictionaryEnumerator IDictionary.GetEnumerator()
        {
            return new DictionaryEnumerator<TKey, TValue>(this);
        }

        void IOrderedDictionary.Insert(int index, object key, object value)
        {
            Insert(index, (TKey) key, (TValue) value);
        }

        bool IDictionary<TKey, TValue>.Remove(TKey key)
        {
            return Remove(key);
        }

        bool ICollection<KeyValuePair<TKey, TValue>>.Remove(KeyValuePair<TKey, TValue> item)
        {
            var result = _items.Remove(item);
            if (!result) return false;

            var eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(
                NotifyCollectionChangedAction.Remove, item
                );

            OnCollectionChanged(eventArgs);

            return result;
        }

        void IDictionary.Remove(object key)
        {
            Remove((TKey) key);
        }

        void IOrderedDictionary.RemoveAt(int index)
        {
            RemoveAt(index);
        }

        bool IDictionary<TKey, TValue>.TryGetValue(TKey key, out TValue value)
        {
            return TryGetValue(key, out value);
        }

        #endregion

        private void Dispose(bool disposing)
        {
            #region dispose unmanaged/managed resources

            if (_disposed)
            {
                // no need to dispose more than once
                return;
            }

            // The lock is disposed only on an explicit Dispose call, and a second call returns
            // early.
            if (disposing && _lock != null)
            {
                _lock.Dispose();
            }

            // indicate that we are disposed
            _disposed = true;

            #endregion
        }

        /// <summary>
        /// Comparer must already be set before this runs. Initialize(comparer) sets it first, so
        /// the new collection uses it.
        /// </summary>
        private void Initialize()
        {
            _items = Comparer != null
                         ? new KeyedValueCollection<TKey, KeyValuePair<TKey, TValue>>(x => x.Key, Comparer)
                         : new KeyedValueCollection<TKey, KeyValuePair<TKey, TValue>>(x => x.Key);

            _lock = new ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion);
        }

        private void Initialize(IEqualityComparer<TKey> comparer)
        {
            // check arguments
            if (comparer == null)
            {
                // A null comparer is rejected here. Use the parameterless constructor to get the
                // default key equality.
                throw new ArgumentNullException("comparer");
            }

            // This must run before Initialize(), which reads Comparer when it builds _items.
            SetComparer(comparer);
            Initialize();
        }

        /// <summary>
        /// Ends a transaction begun by BeginReadTransaction or BeginWriteTransaction, running when
        /// the returned disposable is disposed. It exits whichever lock the calling thread holds
        /// and then sends the changes collected during a write.
        /// </summary>
        private void HandleDispose(object sender, EventArgs e)
        {
            var syncLock = sender as NotifyingDisposable;
            if (syncLock != null)
            {
                syncLock.Disposing -= HandleDispose;
            }

            if (_lock.IsWriteLockHeld)
            {
                // The write lock is released before any event is raised. The lock uses
                // NoRecursion, so a handler that started its own transaction while this thread
                // still held the lock would throw.
                var notifyPending = _notifyCollectionChangedEvent;
                var resetPending = _notifyCollectionResetRequired;
                var pendingRemovedItems = _notifyCollectionChangedEventRemovedItems;
                var pendingAddedKeys = _notifyCollectionChangedEventAddedKeys;
                var pendingReplacedKeys = _notifyCollectionChangedEventReplacedKeys;
                _notifyCollectionChangedEvent = false;
                _notifyCollectionResetRequired = false;
                _notifyCollectionChangedEventRemovedItems = null;
                _notifyCollectionChangedEventAddedKeys = null;
                _notifyCollectionChangedEventReplacedKeys = null;
                _lock.ExitWriteLock();

                if (notifyPending)
                {
                    // A Reset covers every other change recorded in the transaction, so none of
                    // them is sent on its own.
                    if (resetPending)
                    {
                        //reset
                        var resetEvent = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(
                            NotifyCollectionChangedAction.Reset);

                        OnCollectionChanged(resetEvent);
                    }
                    else
                    {
                        //remove 
                        if (pendingRemovedItems.Any())
                        {
                            // Removals are sent before additions. If a key is removed and then
                            // added again, the remove event comes first.
                            List<KeyValuePair<TKey, TValue>> removedItems =
                                pendingRemovedItems.ToList();

                            var removeEvent = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(
                                NotifyCollectionChangedAction.Remove, removedItems);

                            OnCollectionChanged(removeEvent);
                            removedItems.Clear();
                        }

                        //add 
                        if (pendingAddedKeys.Any())
                        {
                            // Keys that were added and then removed in the same transaction are no
                            // longer in _items, so they are left out here.
                            List<KeyValuePair<TKey, TValue>> addedItems =
                                pendingAddedKeys.Where(item => _items.Contains(item)).
                                    Select(item => _items[item]).ToList();

                            var addEvent = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(
                                NotifyCollectionChangedAction.Add, addedItems);

                            OnCollectionChanged(addEvent);
                            addedItems.Clear();
                        }

                        //replace
                        if (pendingReplacedKeys.Any())
                        {
                            // The replace event carries the current pairs and an empty old list,
                            // because the earlier values were not kept.
                            List<KeyValuePair<TKey, TValue>> replacedItems =
                                pendingReplacedKeys
                                    .Where(key => _items.Contains(key))
                                    .Select(key => _items[key]).ToList();

                            var replaceEvent = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(
                                NotifyCollectionChangedAction.Replace, replacedItems, new List<KeyValuePair<TKey, TValue>>());

                            OnCollectionChanged(replaceEvent);
                            replacedItems.Clear();
                        }
                    }


                    pendingRemovedItems.Clear();
                    pendingAddedKeys.Clear();
                    pendingReplacedKeys.Clear();

                    // The fields were set to null before the write lock was released and are
                    // created again by the next BeginWriteTransaction, which means they exist only
                    // while a write transaction is open.
                    pendingRemovedItems = null;
                    pendingAddedKeys = null;
                    pendingReplacedKeys = null;
                }
            }

            // Only the lock kinds this thread actually holds are exited. A thread that holds no
            // lock falls through without doing anything.
            if (_lock.IsUpgradeableReadLockHeld)
            {
                _lock.ExitUpgradeableReadLock();
            }

            if (_lock.IsReadLockHeld)
            {
                _lock.ExitReadLock();
            }
        }

        /// <summary>
        /// Raises a change, or while this thread holds the write lock only records it.
        /// IsWriteLockHeld refers to the calling thread, so changes made by this thread inside a
        /// write transaction are collected and sent by HandleDispose, and every other change goes
        /// out at once.
        /// </summary>
        private void OnCollectionChanged(NotifyKeyedCollectionChangedEventArgs<TKey, TValue> args)
        {
            if (args == null)
            {
                throw new ArgumentNullException("args");
            }

            if (_lock.IsWriteLockHeld)
            {
                // Tells HandleDispose that at least one change was recorded during the
                // transaction, so it has something to send.
                _notifyCollectionChangedEvent = true;

                switch (args.Action)
                {
                    case NotifyCollectionChangedAction.Add:
                        // Only the keys are stored. HandleDispose reads the pairs back from _items
                        // when the transaction ends, so the event carries the final values. An Add
                        // without NewKeyedItems records nothing.
                        if (args.NewKeyedItems != null)
                        {
                            args.NewKeyedItems.ToList().Each(x => _notifyCollectionChangedEventAddedKeys.Add(x.Key));
                            return;
                        }
                        break;
                    case NotifyCollectionChangedAction.Remove:
                        if (args.OldKeyedItems != null)
                        {
                            // Removed pairs are stored whole, because once the transaction ends
                            // they can no longer be read back by key.
                            args.OldKeyedItems.ToList().Each(x => _notifyCollectionChangedEventRemovedItems.Add(x));
                            return;
                        }
                        break;
                    case NotifyCollectionChangedAction.Replace:
                    // Replace and Move share one set. Keys from both the old and the new items go
                    // into it, so a key that appears on either side gets reported.
                    case NotifyCollectionChangedAction.Move:
                        if (args.OldKeyedItems != null)
                        {
                            args.OldKeyedItems.ToList().Each(x => _notifyCollectionChangedEventReplacedKeys.Add(x.Key));
                        }

                        if (args.NewKeyedItems != null)
                        {
                            args.NewKeyedItems.ToList().Each(x => _notifyCollectionChangedEventReplacedKeys.Add(x.Key));
                            return;
                        }

                        break;
                    case NotifyCollectionChangedAction.Reset:
                        // A Reset recorded at any point makes HandleDispose send a single Reset in
                        // place of the separate remove, add and replace events.
                        _notifyCollectionResetRequired = true;
                        return;
                    default:
                        throw new ArgumentOutOfRangeException("args");
                }
                return;
            }

            if (KeyedCollectionChanged != null)
            {
                KeyedCollectionChanged(this, args);
            }

            if (CollectionChanged != null)
            {
                CollectionChanged(this, args);
            }
        }


        /// <summary>
        /// Replaces the value if the key exists and otherwise appends the pair at the end.
        /// UpdateRange passes false so that it can raise a single combined Replace event for the
        /// whole batch.
        /// </summary>
        private void SetValue(TKey key, TValue value, bool notifyCollectionChanged)
        {
            KeyValuePair<TKey, TValue> item = new KeyValuePair<TKey, TValue>(key, value);
            // IndexOf returns -1 for a missing key, and that selects the add branch.
            var index = IndexOf(key);
            NotifyKeyedCollectionChangedEventArgs<TKey, TValue> eventArgs = null;
            if (index > -1)
            {
                var oldItem = _items[index];

                _items[index] = item;

                if (notifyCollectionChanged)
                {
                    eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(
                        NotifyCollectionChangedAction.Replace,
                        item,
                        oldItem,
                        index
                        );
                }
            }
            else
            {
                _items.Add(item);

                if (notifyCollectionChanged)
                {
                    eventArgs = new NotifyKeyedCollectionChangedEventArgs<TKey, TValue>(
                        NotifyCollectionChangedAction.Add, item
                        );
                }
            }

            // When notifyCollectionChanged is false, eventArgs stays null and no event is raised.
            if (notifyCollectionChanged)
                OnCollectionChanged(eventArgs);
        }

        #endregion
    }
}
