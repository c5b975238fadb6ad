using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.Common.Collections.Generic
{
    /// <summary>
    /// Contains a queue that ignores items which have already
    /// been enqueued, so the same item cannot be inserted more
    /// than once.
    /// 
    /// Also optimizes for either performance or for memory usage.
    /// </summary>
    public class QueueSet<T> : IEnumerable<T>
    {
        private const bool FAILED = false;
        private const bool SUCCEEDED = true;

        /// <summary>
        /// Since there is always some trade off with speed and memory-usage
        /// it is possible with our QueueSet class to either optimize for 
        /// memory usage (not retaining a HashSet of all items) or for speed
        /// (retaining an HashSet of all items.)
        /// </summary>
        private readonly bool _optimizeForPerformance;

        /// <summary>
        /// This is the actual queue - it is a simple queue,
        /// so duplicates are kept out by the enqueue methods.
        /// </summary>
        private readonly Queue<T> _queue;

        /// <summary>
        /// There is no true support for a set with objects yet,
        /// so we have used a HashSet here to reproduce the support
        /// of a "set" (an insertable list that ignores duplicates.)
        /// 
        /// If we've not set the _optimizeForPerformance bool, then we
        /// do not retain a set.
        /// </summary>
        private readonly HashSet<T> _set;

        /// <summary>
        /// This is used to cache the previously dequeued items
        /// so that they are not added to the queue again.
        /// 
        /// NOTE: This is a trade-off for memory for performance.
        /// </summary>
        private readonly HashSet<T> _cached;

        /// <summary>
        /// This is the method that we'll use to enqueue our items.
        /// We DUCK detect this one - as soon as the constructor
        /// is called - and do not test the optimizeForPerformance
        /// bool for the lifetime of the instantiated class.
        /// </summary>
        private readonly Func<T, bool> _enqueueMethod;

        #region Constructors

        /// <summary>
        /// By default, a QueueSet will have a capacity of zero.
        /// This constructor will optimize the queue for performance.
        /// </summary>
        public QueueSet() : this(0, true) { }

        /// <summary>
        /// This constructor let us specify how to optimize the QueueSet;
        /// either for memory or for performance.
        /// </summary>
        /// <param name="optimizeForPerformance"></param>
        public QueueSet(bool optimizeForPerformance) : this(0, optimizeForPerformance) { }

        /// <summary>
        /// This constructor initializes the QueueSet to contain the initial
        /// capacity specified, and optimizes it for performance.
        /// </summary>
        /// <param name="capacity"></param>
        public QueueSet(int capacity) : this(capacity, true) { }

        /// <summary>
        /// This constructor will seed the queue with the initial collection
        /// specified and optimize the queueset for performance.
        /// </summary>
        /// <param name="collection"></param>
        public QueueSet(IEnumerable<T> collection) : this(collection, true) { }

        /// <summary>
        /// This constructor will seed the queue with the initial collection
        /// specified and optimize the queue for either performance or
        /// for memory-usage.
        /// </summary>
        /// <param name="collection"></param>
        /// <param name="optimizeForPerformance"></param>
        public QueueSet(IEnumerable<T> collection, bool optimizeForPerformance)
        {
            _optimizeForPerformance = optimizeForPerformance;
            T[] items = collection as T[] ?? collection.ToArray();
            if (_optimizeForPerformance)
            {
                _enqueueMethod = EnqueueFasterThanMemory;
                _set = new HashSet<T>(items);
            }
            else
            {
                _enqueueMethod = EnqueueMemoryThanFaster;
                _cached = new HashSet<T>();
            }
            _queue = new Queue<T>(items.Distinct());
        }

        /// <summary>
        /// Initializes a QueueSet with a specified capacity, and
        /// then optimizes for either performance or for memory usage.
        /// </summary>
        /// <param name="capacity"></param>
        /// <param name="optimizeForPerformance"></param>
        public QueueSet(int capacity, bool optimizeForPerformance)
        {
            _optimizeForPerformance = optimizeForPerformance;
            if (_optimizeForPerformance)
            {
                _enqueueMethod = EnqueueFasterThanMemory;
                _set = new HashSet<T>();
            }
            else
            {
                _enqueueMethod = EnqueueMemoryThanFaster;
                _cached = new HashSet<T>();
            }
            _queue = new Queue<T>(capacity);
        }
        #endregion

        #region IEnumerable<T> Members
        /// <summary>
        /// Enumerator for the QueueSet (an enumerator is simply an object
        /// that allows us to step through a collection of items one at a time)
        /// </summary>
        public IEnumerator<T> GetEnumerator() { return _queue.GetEnumerator(); }
        #endregion

        #region IEnumerable Members
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
        #endregion

        /// <summary>
        /// Clears the queue of elements
        /// </summary>
        public void Clear()
        {
            _queue.Clear();
            if (_optimizeForPerformance)
            {
                _set.Clear();
            }
            else
            {
                _cached.Clear();
            }
        }

        /// <summary>
        /// Determines whether an element is in the queue, or, when the
        /// QueueSet is optimized for performance, whether it was ever enqueued.
        /// </summary>
        /// <param name="item">The object to locate in the queue.</param>
        /// <returns>
        /// true if item is found; otherwise, false.</returns>
        public bool Contains(T item) { return _optimizeForPerformance ? _set.Contains(item) : _queue.Contains(item); }

        /// <summary>
        /// Copies the queue elements to an existing one-dimensional System.Array.
        /// </summary>
        /// <param name="array">The one-dimensional System.Array that is the
        /// destination of the elements copied from the queue. The System.Array
        /// must have zero-based indexing.</param>
        /// <param name="arrayIndex">The zero-based index in array at which
        /// copying begins.</param>
        public void CopyTo(T[] array, int arrayIndex) { _queue.CopyTo(array, arrayIndex); }

        /// <summary>
        /// Number of elements contained in the queue.
        /// </summary>
        public int Count { get { return _queue.Count; } }

        /// <summary>
        /// If the QueueSet object was optimized for performance, and the
        /// item has already been enqueued, then the item will not be added.
        /// 
        /// Or, if the QueueSet object was optimized for memory-usage, and
        /// the item exists in the cache (the hashset) or the queue,
        /// the item will not be added.
        /// </summary>
        /// <param name="item">The item to be added.</param>
        /// <returns>true if the item was added, otherwise false.</returns>
        public bool Enqueue(T item) { return _enqueueMethod(item); }

        private bool EnqueueFasterThanMemory(T item)
        {
            if (!_set.Add(item)) return FAILED;
            _queue.Enqueue(item);
            return SUCCEEDED;
        }

        private bool EnqueueMemoryThanFaster(T item)
        {
            if (_cached.Contains(item) || _queue.Contains(item)) return FAILED;
            _queue.Enqueue(item);
            return SUCCEEDED;
        }

        /// <summary>
        /// This method dequeues an item from the queue.
        /// </summary>
        /// <returns>The item dequeued.</returns>
        public T Dequeue()
        {
            var item = _queue.Dequeue();
            if (!_optimizeForPerformance) _cached.Add(item);
            return item;
        }

        /// <summary>
        /// This method allows us to "peek" at the next item to be dequeued
        /// without actually modifying the queue.
        /// </summary>
        public T Peek() { return _queue.Peek(); }
	}
}
