/*
 * Holds small independent helpers for the DimensionMerge namespace. BinaryFormatter plugs into
 * composite formatting and prints integer values as space-separated binary, octal or hex byte
 * groups. HashQueue is a lock-guarded FIFO that admits each key only once over its lifetime.
 * OrderedHashList keeps keyed entries that also carry a unique integer arrival order, and answers
 * range queries by binary search over a list kept in insertion order, so its arrival orders must
 * be added in ascending order. WarningOrError pairs a message with a system icon, and
 * ISerializableObject declares a string encode/decode pair.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;

using System.Windows.Forms;


#region BinaryFormatter
namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// Used as the provider in calls such as string.Format(new BinaryFormatter(), "{0:H}", 258):
    /// GetFormat hands back this instance, and Format then receives "H" and the value 258.
    /// </summary>
    public class BinaryFormatter : System.IFormatProvider, ICustomFormatter
    {
        // IFormatProvider.GetFormat implementation.
        public object GetFormat(Type formatType)
        {
            // Provide a reference to the current instance?
            if (formatType == typeof(ICustomFormatter)) return this;
            // Otherwise use the general format provider on the current thread.
            return null;
        }

        // Converts the value of a specified object to
        // an equivalent string representation 
        // using the specified format and culture-specific format information.
        public string Format(
            string format,
            object arg,
            IFormatProvider formatProvider)
        {
            int radix; byte[] bValue; string result;
            // Determine the output format to use.
            string formatUpper = string.Empty;
            if (!string.IsNullOrEmpty(format))
            {
                // Use only the first character of the requested format.
                formatUpper = format.Length > 1 ? format.Substring(0, 1) : format;
            }

            // The match ignores case, so "b", "o" and "h" select the same radixes as "B", "O" and
            // "H".
            switch (formatUpper.ToUpper())
            {
                case "B": radix = 2; break;
                case "O": radix = 8; break;
                case "H": radix = 16; break;
                // The full format string goes to the value's own ToString, not just its first
                // character, so "N2" on a double still yields ordinary two-decimal output.
                default:
                    // Check for a user-defined format string.
                    if (arg is IFormattable)
                        return ((IFormattable)arg).ToString(format, formatProvider);
                    // Otherwise return the output of ToString method.
                    if (arg != null)
                    {
                        return arg.ToString();
                    }
                    else
                    {
                        // Only reached for a null argument with a format other than B, O or H.
                        return string.Empty;
                    }
            }

            // Retrieve the value as a byte array.
            if (arg is sbyte)
            {
                // Round-trips through hex text to reuse the two's-complement bits as a byte, for
                // example -1 gives "FF" and then 255, which prints as 11111111 in binary.
                string hexString = ((sbyte)arg).ToString("X2");
                bValue = new byte[] { byte.Parse(hexString, System.Globalization.NumberStyles.HexNumber) };
            }
            else if (arg is byte)
            {
                bValue = new byte[] { (byte)arg };
            }
            else if (arg is short)
            {
                // BitConverter returns bytes in the machine's byte order, so the reversed walk
                // below is what puts the high byte first on a little-endian machine.
                bValue = BitConverter.GetBytes((short)arg);
            }
            else if (arg is int)
            {
                bValue = BitConverter.GetBytes((int)arg);
            }
            else if (arg is long)
            {
                bValue = BitConverter.GetBytes((long)arg);
            }
            else if (arg is ushort)
            {
                bValue = BitConverter.GetBytes((ushort)arg);
            }
            else if (arg is uint)
            {
                bValue = BitConverter.GetBytes((uint)arg);
            }
            else if (arg is ulong)
            {
                bValue = BitConverter.GetBytes((ulong)arg);
            }
            else
            {
                // Any other type is rejected, for example decimal, double, char or string with a
                // B, O or H format.
                throw new ArgumentException(string.Format(
                    "BinaryFormatter does not support the {0} value {1}.", arg.GetType().Name, arg));
            }

            // Convert the byte array to a base-radix string.
            // Revert the output to retain significance.
            result = string.Empty;
            // Walks the bytes from the last index down. For the int 258 on a little-endian machine
            // the bytes are 02 01 00 00, so hex output reads "00 00 01 02".
            for (int byteIndex = bValue.GetUpperBound(0); byteIndex >= bValue.GetLowerBound(0); byteIndex--)
            {
                string byteValue = Convert.ToString(bValue[byteIndex], radix);
                if (radix == 2)
                {
                    // Each byte is left-padded to eight bits, so the short 5 becomes "00000000
                    // 00000101".
                    byteValue = string.Concat(new string('0', 8 - byteValue.Length), byteValue);
                }
                else if (radix == 8)
                {
                    // A byte is at most "377" in octal, so every octal group is four digits and
                    // starts with 0, for example 255 becomes "0377".
                    byteValue = string.Concat(new string('0', 4 - byteValue.Length), byteValue);
                }
                else
                {
                    // Hex groups are two digits, so 10 becomes "0a" because Convert.ToString emits
                    // lowercase letters.
                    byteValue = string.Concat(new string('0', 2 - byteValue.Length), byteValue);
                }
                // Append this byte to the result and delimit.
                result = result + byteValue + " ";
            }
            // Removes the single trailing space left by the last group.
            return result.Trim();
        }
    }
}
#endregion

#region PositiveOrNegative
namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// Sign tests on an int, where zero counts as neither positive nor negative.
    /// </summary>
    public class PositiveOrNegative
    {
        public enum Sign { Positive, Negative, None };

        public static bool IsPositive(int number)
        {
            return (number > 0);
        }

        public static bool IsNegative(int number)
        {
            return (number < 0);
        }

        /// <summary>
        /// Returns None only for 0, the one value both helpers reject.
        /// </summary>
        public static Sign GetSign(int number)
        {
            if (number < 0)
            {
                return Sign.Negative;
            }
            else if (number > 0)
            {
                return Sign.Positive;
            }
            else
            {
                return Sign.None;
            }
        }
    }
}
#endregion

#region HashQueue
namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// Every public member takes the same lock, so a check and the matching insert in Enqueue
    /// cannot be split by another thread.
    /// </summary>
    public class HashQueue<T>
    {
        readonly Queue<T> _queue;
        /// <summary>
        /// This set never shrinks. Dequeue leaves keys in it, so a key that has passed through the
        /// queue is refused for good.
        /// </summary>
        readonly HashSet<T> _addedKeys;
        readonly object _lock = new object();

        public HashQueue()
        {
            _queue = new Queue<T>();
            _addedKeys = new HashSet<T>();
        }

        public int Count
        {
            get
            {
                lock (_lock)
                    return _queue.Count;
            }
        }

        /// <summary>
        /// True for any key ever accepted, including keys already dequeued, not just keys still
        /// waiting.
        /// </summary>
        public bool Contains(T key)
        {
            lock (_lock)
                return _addedKeys.Contains(key);
        }

        /// <summary>
        /// Returns false and leaves the queue unchanged when the key was accepted before.
        /// </summary>
        public bool Enqueue(T key)
        {
            lock (_lock)
            {
                if (!_addedKeys.Contains(key))
                {
                    _queue.Enqueue(key);
                    _addedKeys.Add(key);
                    return true;
                }
                return false;
            }
        }

        /// <summary>
        /// Returns the number of keys in keySet that were enqueued.
        /// </summary>
        public int EnqueueRange(IEnumerable keySet)
        {
            // The whole range is added under one lock, so no other Enqueue can interleave. A key
            // repeated inside keySet is queued and counted once.
            int added = 0;
            lock (_lock)
            {
                // The foreach casts each element of the untyped sequence to T, so an element of
                // another type throws InvalidCastException and keeps the keys already added before
                // it.
                foreach (T key in keySet)
                {
                    if (!_addedKeys.Contains(key))
                    {
                        _queue.Enqueue(key);
                        _addedKeys.Add(key);
                        added++;
                    }
                }
            }
            return added;
        }

        /// <summary>
        /// Returns the key at the head of the queue, or 
        /// the default value of T if the queue is empty.
        /// </summary>
        public T Dequeue()
        {
            lock (_lock)
            {
                if (_queue.Count > 0)
                {
                    return _queue.Dequeue();
                }
            }
            // An empty queue gives default(T), which a caller cannot tell apart from a stored
            // default value.
            return default(T);
        }
    }
}
#endregion

#region OrderedHashList
namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// Keeps each entry reachable by key and by arrival order. Key lookups are hashed, while range
    /// queries binary-search a key list kept in Add order. Removal is lazy: removed keys stay in
    /// that list until a purge.
    /// </summary>
    public class OrderedHashList<K, V>
    {
        /// <summary>
        /// Maps a key to its entry. It is the authority on which keys are present.
        /// </summary>
        Hashtable _entriesByKey;
        /// <summary>
        /// Maps an arrival order to its key. It enforces that no two live entries share an arrival
        /// order.
        /// </summary>
        Hashtable _keysByArrivalOrder;
        /// <summary>
        /// Keys in the order Add appended them. Binary search over it assumes arrival orders
        /// increase along the list. It can still hold removed keys until
        /// PurgeDeletedKeysInArrivalOrder runs.
        /// </summary>
        List<K> _keysInArrivalOrder;
        /// <summary>
        /// Set of keys removed but not yet dropped from _keysInArrivalOrder. Only the keys matter;
        /// the stored value is always true.
        /// </summary>
        Hashtable _deletedKeysInArrivalOrder;
        private object _lock = new object();

        // Internal class to hold entries
        class OrderedHashListEntry
        {
            readonly K _key;
            readonly V _value;
            readonly int _arrivalOrder;

            public OrderedHashListEntry(K key, V value, int arrivalOrder)
            {
                _key = key;
                _value = value;
                _arrivalOrder = arrivalOrder;
            }

            public K Key
            {
                get { return _key; }
            }
            public V Value
            {
                get { return _value; }
            }
            public int ArrivalOrder
            {
                get { return _arrivalOrder; }
            }

            public override string ToString()
            {
                // Renders as [key].[arrivalOrder].[value], for example "[a].[3].[x]".
                return "[" + _key + "].[" + _arrivalOrder + "].[" + _value + "]";
            }
        }

        public OrderedHashList()
        {
            _entriesByKey = new Hashtable();
            _keysByArrivalOrder = new Hashtable();
            _keysInArrivalOrder = new List<K>();
            _deletedKeysInArrivalOrder = new Hashtable();
        }

        public int Count
        {
            get
            {
                lock (_lock)
                    return _entriesByKey.Count;
            }
        }

        /// <summary>
        /// Returns a fresh list in Hashtable enumeration order, which need not match arrival order.
        /// </summary>
        public List<V> Values
        {
            get
            {
                List<V> values = new List<V>();
                lock (_lock)
                {
                    foreach (OrderedHashListEntry entry in _entriesByKey.Values)
                    {
                        values.Add(entry.Value);
                    }
                    return values;
                }
            }
        }

        

        /// <summary>
        /// Resets all four structures together so that no pending deletion outlives the entries it
        /// refers to.
        /// </summary>
        public void Clear()
        {
            lock (_lock)
            {
                _entriesByKey.Clear();
                _keysByArrivalOrder.Clear();
                _keysInArrivalOrder.Clear();
                _deletedKeysInArrivalOrder.Clear();
            }
        }

        /// <summary>
        /// Both the key and the arrival order must be new among live entries. A removed key or
        /// order may be reused.
        /// </summary>
        public void Add(K key, V value, int arrivalOrder)
        {
            OrderedHashListEntry entry = new OrderedHashListEntry(key, value, arrivalOrder);
            lock (_lock)
            {
                if (_entriesByKey.Contains(key))
                {
                    // With a debugger attached, execution pauses here before the exception, at the
                    // point the bad input arrives. Other methods repeat this before throwing.
                    if (System.Diagnostics.Debugger.IsAttached)
                    {
                        System.Diagnostics.Debugger.Break();
                    }
                    throw new InvalidOperationException("Key (" + key.ToString() + ") already exists in the collection");
                }

                if (_keysByArrivalOrder.ContainsKey(arrivalOrder))
                {
                    if (System.Diagnostics.Debugger.IsAttached)
                    {
                        System.Diagnostics.Debugger.Break();
                    }
                    throw new InvalidOperationException("Arrival order (" + arrivalOrder.ToString() + ") already exists in the collection");
                }

                // The two hashtables are updated before the list so that the purge below already
                // sees the new entry's key in _entriesByKey.
                try
                {
                    _entriesByKey.Add(key, entry);
                    _keysByArrivalOrder.Add(entry.ArrivalOrder, entry.Key);

                    // Re-adding a key that is pending deletion would otherwise leave its old
                    // position in the list next to the new one. Purging drops the old occurrence
                    // and clears the pending set, so the new append is not purged later.
                    if (_deletedKeysInArrivalOrder.ContainsKey(key))
                    {
                        PurgeDeletedKeysInArrivalOrder();
                    }
                    _keysInArrivalOrder.Add(entry.Key);
                }
                catch (Exception ex)
                {
                    if (System.Diagnostics.Debugger.IsAttached)
                    {
                        System.Diagnostics.Debugger.Break();
                    }
                    // Any failure after the duplicate checks is wrapped, with the original kept as
                    // the inner exception.
                    throw new ApplicationException("Unexpected exception in OrderedHashList.Add: " + ex.Message, ex);
                }
            }
        }

        /// <summary>
        /// Removes the value with the given key and 
        /// returns the value removed, or null if the 
        /// given key didn't exist in the collection.
        /// </summary>
        public V Remove(K key)
        {
            // For a value type V a missing key returns default(V), not null.
            V generatedValue = default(V);
            lock (_lock)
            {
                // The Hashtable indexer yields null for a missing key, which is how absence is
                // detected here.
                OrderedHashListEntry entry = (OrderedHashListEntry)(_entriesByKey[key]);
                if (entry != null)
                {
                    try
                    {
                        generatedValue = entry.Value;
                        _entriesByKey.Remove(entry.Key);
                        // Only the two hashtables change at once. The list is cleaned lazily on
                        // the next search or re-add of the same key.
                        _keysByArrivalOrder.Remove(entry.ArrivalOrder);
                        // Setting by key marks the key as removed even if it is already pending
                        // a purge.
                        _deletedKeysInArrivalOrder[entry.Key] = true;
                    }
                    catch (Exception ex)
                    {
                        if (System.Diagnostics.Debugger.IsAttached)
                        {
                            System.Diagnostics.Debugger.Break();
                        }
                        throw new ApplicationException("Unexpected exception in OrderedHashList.Remove removing entry from internal structures: " + ex.Message, ex);
                    }
                }
            }
            return generatedValue;
        }

        public bool ContainsKey(K key)
        {
            lock (_lock)
                return _entriesByKey.ContainsKey(key);
        }

        /// <summary>
        /// Gives default(V) when no live entry has this arrival order.
        /// </summary>
        public V GetValueAtArrivalOrder(int arrivalOrder)
        {
            lock (_lock)
            {
                if (_keysByArrivalOrder.ContainsKey(arrivalOrder))
                {
                    K key = (K)(_keysByArrivalOrder[arrivalOrder]);
                    return ((OrderedHashListEntry)(_entriesByKey[key])).Value;
                }
            }

            return default(V);
        }

        public K GetKeyAtArrivalOrder(int arrivalOrder)
        {

            lock (_lock)
            {
                if (_keysByArrivalOrder.ContainsKey(arrivalOrder))
                {
                    return (K)(_keysByArrivalOrder[arrivalOrder]);
                }
            }

            return default(K);
        }

        public int GetArrivalOrderOfKey(K key)
        {
            lock (_lock)
            {
                if (_entriesByKey.ContainsKey(key))
                {
                    return ((OrderedHashListEntry)(_entriesByKey[key])).ArrivalOrder;
                }

            }
            // -1 signals a key that is not present.
            return -1;
        }

        /// <summary>
        /// Copies the keys under the lock and converts them to K outside it. The order is Hashtable
        /// enumeration order, not arrival order.
        /// </summary>
        public List<K> GetKeys()
        {
            List<K> generatedKeys = new List<K>();
            ArrayList _entryKeys = new ArrayList();
            lock (_lock)
            {
                _entryKeys.AddRange(_entriesByKey.Keys);
            }

            foreach (K key in _entryKeys)
            {
                generatedKeys.Add(key);
            }
            return generatedKeys;
        }

        /// <summary>
        /// Returns a list of keys ordered by arrival order, with
        /// arrival orders between fromArrivalOrder and toArrivalOrder.
        /// </summary>
        public List<K> GetKeys(int fromArrivalOrder, int toArrivalOrder)
        {
            // Example with keys A, B, C, D at arrival orders 10, 20, 30, 40: GetKeys(15, 35)
            // returns B and C, while GetKeys(22, 28) returns an empty list.
            List<K> generatedKeys = new List<K>();

            lock (_lock)
            {
                try
                {
                    // With no live entries the result is empty without any search.
                    if (_entriesByKey.Count > 0)
                    {
                        int fromEntryIndex;
                        int toEntryIndex;
                        try
                        {
                            // The search may land on a neighbour on either side of the requested
                            // order, so the start is widened one step left and the end one step
                            // right, then tightened by the loops below. For 15 the search lands on
                            // index 0, order 10, so the start stays at 0.
                            fromEntryIndex = Math.Max(0, IndexOfArrivalOrder(fromArrivalOrder, true) - 1);
                            // For 35 the search lands on index 3, order 40. Adding 1 gives 4,
                            // capped at the last index, 3.
                            toEntryIndex = Math.Min(IndexOfArrivalOrder(toArrivalOrder, true) + 1, _keysInArrivalOrder.Count - 1);
                        }
                        catch (Exception ex)
                        {
                            if (System.Diagnostics.Debugger.IsAttached)
                            {
                                System.Diagnostics.Debugger.Break();
                            }
                            throw new ApplicationException("Unexpected exception in OrderedHashList.GetKeys determining start and end positions to retrieve: " + ex.Message, ex);
                        }



                        try
                        {
                            bool found;

                            found = false;
                            // Moves the start right past entries below fromArrivalOrder. For 15 it
                            // steps from A, order 10, to B, order 20.
                            while (!found && (fromEntryIndex < _keysInArrivalOrder.Count))
                            {
                                K testEntryKey = _keysInArrivalOrder[fromEntryIndex];
                                if (((OrderedHashListEntry)(_entriesByKey[testEntryKey])).ArrivalOrder >= fromArrivalOrder)
                                {
                                    found = true;
                                }

                                else
                                {
                                    fromEntryIndex++;
                                }
                            }

                            found = false;
                            // Moves the end left past entries above toArrivalOrder. For 35 it
                            // steps from D, order 40, to C, order 30, giving the range B..C.
                            while (!found && (toEntryIndex >= 0))
                            {
                                K testEntryKey = _keysInArrivalOrder[toEntryIndex];
                                if (((OrderedHashListEntry)(_entriesByKey[testEntryKey])).ArrivalOrder <= toArrivalOrder)
                                {
                                    found = true;
                                }

                                else
                                {
                                    toEntryIndex--;
                                }
                            }

                            // Keeps the range length at least zero, so a window holding no keys
                            // yields no keys.
                            toEntryIndex = Math.Max(toEntryIndex, fromEntryIndex - 1);
                        }
                        catch (Exception ex)
                        {
                            if (System.Diagnostics.Debugger.IsAttached)
                            {
                                System.Diagnostics.Debugger.Break();
                            }
                            throw new ApplicationException("Unexpected exception in OrderedHashList.GetKeys refining start and end positions to retrieve: " + ex.Message, ex);
                        }



                        try
                        {
                            // A start that ran past the end of the list means every entry is below
                            // fromArrivalOrder, so nothing is returned.
                            if (fromEntryIndex < _keysInArrivalOrder.Count)
                            {
                                generatedKeys.AddRange(_keysInArrivalOrder.GetRange(fromEntryIndex, ((toEntryIndex - fromEntryIndex) + 1)));
                            }
                        }
                        catch (Exception ex)
                        {
                            if (System.Diagnostics.Debugger.IsAttached)
                            {
                                System.Diagnostics.Debugger.Break();
                            }
                            throw new ApplicationException("Unexpected exception in OrderedHashList.GetKeys retrieving keyset: " + ex.Message, ex);
                        }
                    }
                }
                catch (Exception ex)
                {
                    if (System.Diagnostics.Debugger.IsAttached)
                    {
                        System.Diagnostics.Debugger.Break();
                    }
                    // The inner catches already wrapped the error. This outer catch only adds a
                    // debugger pause before passing it on.
                    throw ex;
                }


            }

            return generatedKeys;
        }

        /// <summary>
        /// Read-only lookup that returns default(V) for a missing key instead of throwing.
        /// </summary>
        public V this[K key]
        {
            get
            {
                lock (_lock)
                {
                    if (_entriesByKey.ContainsKey(key))
                    {
                        return ((OrderedHashListEntry)(_entriesByKey[key])).Value;
                    }

                    return default(V);
                }
            }
        }

        /// <summary>
        /// Returns the index in _keysInArrivalOrder of the 
        /// key with the arrival order arrivalOrder.  If closeEnough 
        /// is true then this will return the index of the entry 
        /// with the closest arrival order (closest not to exceed) even if 
        /// there is no key for arrivalOrder or any key is not found.
        /// 
        /// Returns -1 if _keysInArrivalOrder is empty or if 
        /// no key for arrivalOrder is found (and !closeEnough).
        /// </summary>
        private int IndexOfArrivalOrder(int arrivalOrder, bool closeEnough)
        {
            // An arrival order of 0 with closeEnough returns index 0 at once, without purging or
            // checking for an empty list.
            if ((arrivalOrder == 0) && closeEnough)
            {
                return 0;
            }
            else if (_keysInArrivalOrder.Count == 0)
            {
                return -1;
            }
            else
            {
                // Deleted keys have no entry in _entriesByKey, so they must leave the list before
                // the helper reads entries from it.
                PurgeDeletedKeysInArrivalOrder();
                int initialDepth = 0;
                return IndexOfArrivalOrder_Helper(initialDepth, arrivalOrder, closeEnough, 0, _keysInArrivalOrder.Count - 1);
            }
        }

        private int IndexOfArrivalOrder_Helper(int depth, int arrivalOrder, bool closeEnough, int fromIndex, int toIndex)
        {
            // Each level at least halves the range, so 32 levels cover any list an int count can
            // index. Going deeper raises this exception instead of recursing further.
            if (depth > 32)
            {
                if (System.Diagnostics.Debugger.IsAttached)
                {
                    System.Diagnostics.Debugger.Break();
                }
                throw new ApplicationException("Stack overflow condition detected in OrderedHashList.IndexOfArrivalOrder_Helper.");
            }

            // For the range 0..3 the midpoint is 1. Integer division rounds down.
            int testIndex = ((fromIndex + toIndex) / 2);
            K testKey;
            OrderedHashListEntry testEntry;

            try
            {
                testKey = _keysInArrivalOrder[testIndex];
            }
            catch (Exception ex)
            {
                if (System.Diagnostics.Debugger.IsAttached)
                {
                    System.Diagnostics.Debugger.Break();
                }
                throw new ApplicationException("OrderedHashList.IndexOfArrivalOrder_Helper had an exception retrieving index " + testIndex.ToString() + " from key list (count: " + _keysInArrivalOrder.Count.ToString() + "): " + ex.Message, ex);
            }

            testEntry = ((OrderedHashListEntry)(_entriesByKey[testKey]));

            if (testEntry.ArrivalOrder == arrivalOrder)
            {
                return testIndex;
            }
            else
            {
                // A one-element range that did not match ends the search. With closeEnough it
                // returns that index, whose order may sit above or below the requested one.
                if (fromIndex == toIndex)
                {
                    if (closeEnough)
                    {
                        return fromIndex;
                    }
                    else
                    {
                        return -1;
                    }
                }
                else if (testEntry.ArrivalOrder > arrivalOrder)
                {
                    // Math.Max keeps the range end from dropping below fromIndex when the midpoint
                    // equals fromIndex, for example the range 2..3 with midpoint 2 becomes 2..2.
                    return IndexOfArrivalOrder_Helper(depth + 1, arrivalOrder, closeEnough, fromIndex, Math.Max(fromIndex, testIndex - 1));
                }
                else
                {
                    // Math.Min keeps the new start within the range, so fromIndex never passes
                    // toIndex.
                    return IndexOfArrivalOrder_Helper(depth + 1, arrivalOrder, closeEnough, Math.Min(testIndex + 1, toIndex), toIndex);
                }
            }
        }

        /// <summary>
        /// Rebuilds the key list without pending-deletion keys, keeping the survivors in their
        /// relative order, then empties the pending set. With nothing pending it does nothing.
        /// </summary>
        private void PurgeDeletedKeysInArrivalOrder()
        {
            if (_deletedKeysInArrivalOrder.Count > 0)
            {
                List<K> newKeysInArrivalOrder = new List<K>();

                for (int keyIndex = 0; keyIndex < _keysInArrivalOrder.Count; keyIndex++)
                {
                    if (!(_deletedKeysInArrivalOrder.ContainsKey(_keysInArrivalOrder[keyIndex])))
                    {
                        newKeysInArrivalOrder.Add(_keysInArrivalOrder[keyIndex]);
                    }
                }

                // Replaces the list with a new instance, so earlier references to the old list
                // stop seeing changes.
                _keysInArrivalOrder = newKeysInArrivalOrder;
                _deletedKeysInArrivalOrder.Clear();
            }
        }
    }
}
#endregion

#region WarningOrError
namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// Immutable once built: both the flag and the message are set only in the constructor.
    /// </summary>
    public class WarningOrError
    {
        // private members
        bool _isError;
        string _message;

        public WarningOrError(bool isError, string message)
        {
            _isError = isError;
            _message = message;
        }

        public bool IsError
        {
            get
            {
                return _isError;
            }
        }

        /// <summary>
        /// Errors show the exclamation system icon and warnings the information icon.
        /// </summary>
        public System.Drawing.Icon Icon
        {
            get
            {
                if (_isError)
                {
                    return System.Drawing.SystemIcons.Exclamation;
                }
                else
                {
                    return System.Drawing.SystemIcons.Information;
                }
            }
        }



        public string Message
        {
            get
            {
                return _message;
            }
        }
    }
}

#endregion

#region ISerializableObject
namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// Declares a conversion of an object to a string and a method that takes such a string back
    /// into the object.
    /// </summary>
    public interface ISerializableObject
    {
        string EncodeToString();
        void DecodeFromString(string encodedSerializableObject);
    }
}
#endregion
