using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Globalization;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// Merges several per-key queues, each strictly ascending, and hands out the lowest value
    /// across them. A value is released only when no queue could still receive a smaller or equal
    /// value.
    /// </summary>
    public class QueueSynchonizer<TQueueKey, TQueueValue> : IQueueSynchonizer<TQueueKey, TQueueValue>
    {
        private readonly Dictionary<TQueueKey, QueueEx> _queues = new Dictionary<TQueueKey, QueueEx>();
        private long _currentSequenceValue;

        /// <summary>
        /// Initializes a new instance of the QueueSynchonizer class, using the default comparer for the TQueueValue type.
        /// </summary>
        public QueueSynchonizer() : this(Comparer<TQueueValue>.Default) { }

        /// <summary>
        /// Initializes a new instance of the QueueSynchonizer class, using the specified comparer.
        /// </summary>
        /// <param name="comparer"></param>
        public QueueSynchonizer(IComparer<TQueueValue> comparer)
        {
            // A null comparer falls back to the default comparer, so Comparer is never null.
            Comparer = comparer ?? Comparer<TQueueValue>.Default;
        }

        /// <summary>
        /// Gets the comparer used for comparing queue items.
        /// </summary>
        public IComparer<TQueueValue> Comparer { get; private set; }

        /// <summary>
        /// Gets the total number of queued itmes in all queues.
        /// </summary>
        public int Count
        {
            get
            {
                return _queues.Values.Sum(queue => queue.Count);
            }
        }

        /// <summary>
        /// Gets the number of queued items for a given queue.
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public int QueueCount(TQueueKey key)
        {
            return _queues[key].Count;
        }

        /// <summary>
        /// Adds a new queue to the collection of queues.
        /// </summary>
        /// <param name="key">The key for the new queue.</param>
        public void Add(TQueueKey key)
        {
            AddQueue(key);
        }

        /// <summary>
        /// Returns the total number of rows enqueued into the specified queue.
        /// </summary>
        /// <param name="key">The queue to count.</param>
        /// <returns>The numnber of rows enqueued into the queue.</returns>
        public ulong CountRows(TQueueKey key)
        {
            QueueEx queue;

            // An unknown key reports 0 rows rather than throwing.
            if (!_queues.TryGetValue(key, out queue))
                return 0;

            return queue.CountRows;
        }

        private QueueEx AddQueue(TQueueKey key)
        {
            QueueEx queue = new QueueEx(key, Comparer);

            // Dictionary.Add throws if the key already exists, so Add rejects duplicate queue
            // keys.
            _queues.Add(key, queue);

            return queue;
        }

        /// <summary>
        /// Removes an existing queue from the collection of queues.
        /// </summary>
        /// <param name="key">The key of the queue to remove.</param>
        public void Remove(TQueueKey key)
        {
            QueueEx queue = RetrieveQueue(key);
            _queues.Remove(queue.Key);
        }

        /// <summary>
        /// Enqueues a new value to the specified queue.
        /// </summary>
        /// <param name="key">The key of the queue.</param>
        /// <param name="value">The value to enqueue.</param>
        public void Enqueue(TQueueKey key, TQueueValue value)
        {
            // Enqueue creates unknown queues on demand, whereas Dequeue, Remove and
            // MarkQueueComplete throw for unknown keys.
            QueueEx queue = RetrieveQueue(key, true);
            queue.Enqueue(value);
        }

        /// <summary>
        /// Enqueues a range of values to the specified queue.
        /// </summary>
        /// <param name="key">The key of the queue.</param>
        /// <param name="values">The values to enqueue.</param>
        public void EnqueueRange(TQueueKey key, IEnumerable<TQueueValue> values)
        {
            QueueEx queue = RetrieveQueue(key, true);

            foreach (var value in values)
            {
                queue.Enqueue(value);
            }
        }

        /// <summary>
        /// Attempts to retrieve the next available value from the specified queue.
        /// </summary>
        /// <param name="key">The key of the queue from which to retrieve an item.</param>
        /// <returns>The value retrieved, or null if no data is available.</returns>
        public QueueResult<TQueueKey, TQueueValue> Dequeue(TQueueKey key)
        {
            return CreateQueueResult(key);
        }

        /// <summary>
        /// Attempts to retrieve the lowest value (key) from the entire set of queues.  
        /// </summary>
        /// <returns>A result containing the key and value for the lowest value found among the collection of
        /// queues, in addition to any other queues containing identical keys.  Returns null if unable to determine a lowest value (for example, if one or more queues are currently empty.)
        /// </returns>
        public QueueResult<TQueueKey, TQueueValue> Dequeue()
        {
            //find the lowest value among all queues
            var tuple = FindLowestValue();

            if (tuple == null)
                return null;

            //found the lowest value... retrieve and return the value for all matches.
            var result = CreateQueueResult(tuple.Item1);

            // Each matching queue is dequeued once, and each call consumes a new sequence number.
            // All results from one call therefore carry consecutive sequence numbers, with the
            // primary result first.
            foreach (var key in tuple.Item3)
            {
                result.OtherMatches.Add(CreateQueueResult(key));
            }

            return result;
        }

        /// <summary>
        /// Marks the speified queue as "Complete".  This means that no more entries will be added to the queue, and its
        /// entries can be consumed when they can be evaluated against the other complete or incomplete queues.
        /// </summary>
        /// <param name="key">The key of the queue to mark.</param>
        public void MarkQueueComplete(TQueueKey key)
        {
            QueueEx queue = RetrieveQueue(key);
            // A completed queue can still have rows enqueued. Only the release rules consult this
            // flag.
            queue.Complete = true;
        }

        private QueueResult<TQueueKey, TQueueValue> CreateQueueResult(TQueueKey key)
        {
            QueueEx queue = RetrieveQueue(key);

            // The sequence counter advances even when the queue is empty and the result is null.
            return CreateQueueResult(queue, _currentSequenceValue++);
        }

        private static QueueResult<TQueueKey, TQueueValue> CreateQueueResult(QueueEx queue, long sequence)
        {
            // An empty queue returns null rather than throwing from Queue.Dequeue.
            if (queue.Count == 0)
                return null;

            TQueueValue value = queue.Dequeue();

            // The status is taken after the dequeue, so it describes what remains in the queue.
            return new QueueResult<TQueueKey, TQueueValue>(queue.Key, value, DetermineQueueStatus(queue), sequence);

        }

        private static Tuple<TQueueKey, TQueueValue> PeekQueue(QueueEx queue)
        {
            if (queue.Count == 0)
                return null;

            TQueueValue value = queue.Peek();

            return new Tuple<TQueueKey, TQueueValue>(queue.Key, value);
        }

        private static TQueueValue PeekLastQueue(QueueEx queue)
        {
            // Before anything has been enqueued, this returns the default value instead of a
            // stored one.
            if (!queue.InitialValueAdded)
                return default(TQueueValue);

            return queue.PeekLast();
        }

        private static QueueStatus DetermineQueueStatus(QueueEx queue)
        {
            if (queue.Count > 0)
                return QueueStatus.Available;

            // Waiting means the queue is empty but still open, so more rows may arrive.
            if (queue.Count == 0 && queue.Complete)
                return QueueStatus.Complete;

            return QueueStatus.Waiting;
        }

        /// <summary>
        /// Returns null whenever a safe minimum cannot be proven: an open queue that is currently
        /// empty might still receive a lower value, so nothing is released until it has data or is
        /// marked complete.
        /// </summary>
        private Tuple<TQueueKey, TQueueValue, IEnumerable<TQueueKey>> FindLowestValue()
        {
            HashSet<TQueueKey> connectedKeys = new HashSet<TQueueKey>();
            Tuple<TQueueKey, TQueueValue> minimumValue = null;

            // Retrieve the lowest value from the collection of queues.
            foreach (var queue in _queues.Values.Where(item => !item.Complete || item.Count > 0))
            {
                var item = PeekQueue(queue);

                if (item == null)
                    return null;

                if (minimumValue == null)
                {
                    minimumValue = item;
                }
                else
                {
                    int compare = Comparer.Compare(minimumValue.Item2, item.Item2);
                    // Item1 of the result is the first queue seen holding the minimum, and Item3
                    // lists the other queues whose heads are equal to it. A strictly lower head
                    // replaces the minimum and discards the matches gathered so far.
                    if (compare >= 0)
                    {
                        if (compare == 0)
                        {
                            // An equal head is only released when this queue is complete or has
                            // already been given something greater. If its last added value equals
                            // the head, the next row could still arrive, so the method returns
                            // null and waits.
                            int last = Comparer.Compare(PeekLastInternal(queue), item.Item2);
                            if (last <= 0 && !IsQueueComplete(queue.Key))
                                return null;

                            connectedKeys.Add(item.Item1);
                        }
                        else
                        {
                            if (compare >= 0)
                            {
                                minimumValue = item;
                                connectedKeys.Clear();
                            }
                        }
                    }
                }
            }
            
            // This is reached when every queue is complete and drained, or when no queues exist.
            if(minimumValue == null)
                return null;

            // The same rule applies to the winning queue. For example, if its head is 5 and its
            // last added value is also 5 while the queue is open, the value is held back.
            var lastComparison = Comparer.Compare(PeekLastInternal(minimumValue.Item1), minimumValue.Item2);
            if (lastComparison <= 0 && !IsQueueComplete(minimumValue.Item1))
                return null;

            return new Tuple<TQueueKey, TQueueValue, IEnumerable<TQueueKey>>(minimumValue.Item1, minimumValue.Item2, connectedKeys);
        }

        private QueueEx RetrieveQueue(TQueueKey key, bool createIfNotExists = false)
        {
            QueueEx retVal;
            if (!_queues.TryGetValue(key, out retVal))
            {
                if(!createIfNotExists)
                    throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, "The specified queue {0} does not exist.", key));

                retVal = AddQueue(key);
            }

            return retVal;
        }

        /// <summary>
        /// Mark all queues as complete, and indicate that queues will no
        /// longer be processed.
        /// </summary>
        public void MarkAllComplete()
        {
            foreach (var queue in _queues)
            {
                queue.Value.Complete = true;
            }
        }

        /// <summary>
        /// Indicates if the specified queue has been marked complete.
        /// </summary>
        /// <param name="key">The key of the queue.</param>
        /// <returns>True if the queue has been marked complete, false if still accepting items.</returns>
        public bool IsQueueComplete(TQueueKey key)
        {
            QueueEx queue = RetrieveQueue(key);

            return queue.Complete;
        }

        /// <summary>
        /// Gets an indicator telling whether or not all queues have been marked complete.  
        /// If true, then processing can finish when the queues are empty.  If false, then
        /// called code will wait for new items to be added to the queue, even if the queue
        /// is currently empty.
        /// </summary>
        public bool AllQueuesComplete 
        { 
            get
            {
                // This is false when no queues exist, so an empty synchronizer never reports
                // completion.
                return _queues.Count > 0 && _queues.Values.All(item => item.Complete);
            }
        }

        /// <summary>
        /// Gets a valye telling the status of all queues.
        /// If all queues are empty and complete, returns complete.  If a lowest value can be determined, returns
        /// available.  If not enough information is available to determine the status (for example,
        /// only one queue is accepting items), returns waiting.
        /// </summary>
        public QueueStatus Status
        {
            get
            {
                // If no queues exist, Complete is never returned. The check falls through to
                // FindLowestValue, which yields null, and with no queues the Waiting test is also
                // false, so the getter throws.
                if (_queues.Count > 0 && Count == 0)
                {
                    if (_queues.Values.All(item => item.Complete))
                        return QueueStatus.Complete;
                }

                if (FindLowestValue() != null)
                    return QueueStatus.Available;

                // When no lowest value can be found but some open or non-empty queue holds at most
                // one item, the state is treated as waiting for input.
                if (_queues.Values.Where(item => !item.Complete || item.Count > 0).Any(item => item.Count <= 1))
                    return QueueStatus.Waiting;

                throw new InvalidOperationException("Could not calculate current queue status.");
            }
        }

        /// <summary>
        /// Retrieves the next available value from the specified queue, but does not remove it
        /// from the queue.
        /// </summary>
        /// <param name="key">The key of the queue to peek.</param>
        /// <returns>The value peeked.  If no values are available, this method returns null.</returns>
        public TQueueValue Peek(TQueueKey key)
        {
            QueueEx queue = RetrieveQueue(key);

            Tuple<TQueueKey, TQueueValue> tuple = PeekQueue(queue);

            // An empty queue returns the default value. For value types this cannot be told apart
            // from a real stored default.
            return tuple != null ? tuple.Item2 : default(TQueueValue);
        }

        /// <summary>
        /// Gets the last value added to the queue, even if it has already been consumed.
        /// </summary>
        /// <param name="key">The key of the queue to peek.</param>
        /// <returns></returns>
        public TQueueValue PeekLast(TQueueKey key)
        {
            return PeekLastInternal(key);
        }

        /// <summary>
        /// Gets an indicator telling whether or not a specified queue has all other queues marked as complete.  Useful for determining if no additional items are expected into other queues.
        /// </summary>
        /// <param name="key">The key of the queue.</param>
        /// <returns>True if all other queues have been marked as complete.</returns>
        public bool OtherQueuesComplete(TQueueKey key)
        {
            QueueEx queue = RetrieveQueue(key, false);

            // The given queue is excluded from the check, so this is true when it is the only
            // queue.
            return _queues.Values.All(testQueue => queue == testQueue || testQueue.Complete);
        }

        private TQueueValue PeekLastInternal(TQueueKey key)
        {
            QueueEx queue = RetrieveQueue(key);

            return PeekLastInternal(queue);
        }

        private static TQueueValue PeekLastInternal(QueueEx queue)
        {
            return PeekLastQueue(queue);
        }

        private class QueueEx : Queue<TQueueValue>
        {
            private readonly IComparer<TQueueValue> _comparer;
            private TQueueValue _lastValueAdded;
            private bool _initialValueAdded;
            private UInt64 _rowCount;

            public QueueEx(TQueueKey key, IComparer<TQueueValue> comparer)
            {
                Key = key;
                _comparer = comparer;
            }

            public bool Complete { get; set; }
            public TQueueKey Key { get; private set; }
            public ulong CountRows { get { return _rowCount; } }
            public bool InitialValueAdded { get { return _initialValueAdded; } }

            /// <summary>
            /// This hides Queue.Enqueue, so ordering and duplicate checks are skipped if the
            /// instance is used through a Queue&lt;T&gt; reference. The synchronizer always calls
            /// it on QueueEx.
            /// </summary>
            public new void Enqueue(TQueueValue item)
            {
                // On the first item the comparison is made against itself, giving 0. The
                // _initialValueAdded test below then keeps it from being taken as a duplicate.
                if (!_initialValueAdded)
                {
                    _lastValueAdded = item;
                }

                int compare = _comparer.Compare(_lastValueAdded, item);

                // Values equal under the comparer are rejected within a single queue, so each
                // queue is strictly ascending.
                if (compare == 0 && _initialValueAdded)
                    throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, "Duplicate items cannot be added to the same queue."));

                if (compare > 0)
                {
                    string message = "Items must be added to the queue in sorted, ascending order.";

                    // The message lists every public property of the values, so the out-of-order
                    // rows can be identified.
                    if (_lastValueAdded != null) message += string.Format(CultureInfo.InvariantCulture, "Last Key Added={0}", GetPropertyValues(_lastValueAdded));
                    if (item != null) message += string.Format(CultureInfo.InvariantCulture, "Current Key={0}", GetPropertyValues(item));
    
                    throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, message));
                }

                // This counts every accepted row and is never decremented by a dequeue. It
                // therefore differs from Count once rows have been consumed.
                _rowCount++;

                base.Enqueue(item);
                // The last value is kept after it is dequeued, so the release rules in
                // FindLowestValue can compare against rows already handed out.
                _lastValueAdded = item;
                if (!_initialValueAdded)
                    _initialValueAdded = true;
            }

            private static string GetPropertyValues(TQueueValue value)
            {
                var result = new StringBuilder(100);

                foreach (var prop in typeof(TQueueValue).GetProperties().Where(p => p.GetIndexParameters().Length == 0))
                {
                    result.AppendFormat("{0}={1}.", prop.Name, prop.GetValue(value, null));
                }

                return result.ToString();
            }

            public TQueueValue PeekLast()
            {
                return _lastValueAdded;
            }
        }
    }

}
