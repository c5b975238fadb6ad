using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Sql.RowStoreGrid;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// A business key: the key columns' values written by a type handler map. Keys compare
    /// column by column through that map; the default value is the null key.
    /// </summary>
    public struct KeyStruct : IComparable<KeyStruct>, IEquatable<KeyStruct>
    {
        private readonly byte[] _data;
        private readonly TypeHandlerMap _map;

        public static readonly KeyStruct NullKeyStruct = default(KeyStruct);

        public KeyStruct(byte[] data, TypeHandlerMap map)
        {
            _data = data;
            _map = map;
        }

        public bool IsNull { get { return _data == null; } }

        public int CompareTo(KeyStruct other)
        {
            if (_data == null || other._data == null)
                return (_data == null ? 0 : 1) - (other._data == null ? 0 : 1);
            return (_map ?? other._map).Compare(_data, other._data);
        }

        public bool Equals(KeyStruct other)
        {
            if (_data == null || other._data == null)
                return _data == null && other._data == null;
            return _data.SequenceEqual(other._data);
        }

        public override bool Equals(object obj)
        {
            return obj is KeyStruct && Equals((KeyStruct)obj);
        }

        public override int GetHashCode()
        {
            if (_data == null) return 0;
            int hash = 17;
            foreach (byte b in _data) hash = hash * 31 + b;
            return hash;
        }

        public static bool operator ==(KeyStruct left, KeyStruct right) { return left.Equals(right); }
        public static bool operator !=(KeyStruct left, KeyStruct right) { return !left.Equals(right); }

        public override string ToString()
        {
            if (_data == null) return "<null>";
            if (_map == null) return BitConverter.ToString(_data);
            return string.Join(", ", _map.Read(_data).Select(v => v == null ? "NULL" : v.ToString()));
        }
    }

    /// <summary>A value taken from one queue of a synchronizer, with the equal values taken from the others.</summary>
    public class QueueResult<TQueueKey, TQueueValue>
    {
        public QueueResult(TQueueKey queueKey, TQueueValue value, QueueStatus status, long sequence)
        {
            QueueKey = queueKey;
            Value = value;
            Status = status;
            Sequence = sequence;
            OtherMatches = new List<QueueResult<TQueueKey, TQueueValue>>();
        }

        public TQueueKey QueueKey { get; private set; }
        public TQueueValue Value { get; private set; }
        public QueueStatus Status { get; private set; }
        public long Sequence { get; private set; }
        public List<QueueResult<TQueueKey, TQueueValue>> OtherMatches { get; private set; }
    }

    /// <summary>The queue synchronizer for several threads: every call is made under one lock.</summary>
    public class ConcurrentQueueSynchonizer<TQueueKey, TQueueValue> : IQueueSynchonizer<TQueueKey, TQueueValue>
    {
        private readonly QueueSynchonizer<TQueueKey, TQueueValue> _inner;
        private readonly object _lock = new object();

        public ConcurrentQueueSynchonizer(IComparer<TQueueValue> comparer)
        {
            _inner = new QueueSynchonizer<TQueueKey, TQueueValue>(comparer);
        }

        public IComparer<TQueueValue> Comparer { get { return _inner.Comparer; } }
        public int Count { get { lock (_lock) return _inner.Count; } }
        public bool AllQueuesComplete { get { lock (_lock) return _inner.AllQueuesComplete; } }
        public QueueStatus Status { get { lock (_lock) return _inner.Status; } }
        public int QueueCount(TQueueKey key) { lock (_lock) return _inner.QueueCount(key); }
        public void Add(TQueueKey key) { lock (_lock) _inner.Add(key); }
        public void Remove(TQueueKey key) { lock (_lock) _inner.Remove(key); }
        public ulong CountRows(TQueueKey key) { lock (_lock) return _inner.CountRows(key); }
        public void Enqueue(TQueueKey key, TQueueValue value) { lock (_lock) _inner.Enqueue(key, value); }
        public void EnqueueRange(TQueueKey key, IEnumerable<TQueueValue> values) { lock (_lock) _inner.EnqueueRange(key, values); }
        public QueueResult<TQueueKey, TQueueValue> Dequeue(TQueueKey key) { lock (_lock) return _inner.Dequeue(key); }
        public QueueResult<TQueueKey, TQueueValue> Dequeue() { lock (_lock) return _inner.Dequeue(); }
        public void MarkQueueComplete(TQueueKey key) { lock (_lock) _inner.MarkQueueComplete(key); }
        public void MarkAllComplete() { lock (_lock) _inner.MarkAllComplete(); }
        public bool IsQueueComplete(TQueueKey key) { lock (_lock) return _inner.IsQueueComplete(key); }
        public TQueueValue Peek(TQueueKey key) { lock (_lock) return _inner.Peek(key); }
        public TQueueValue PeekLast(TQueueKey key) { lock (_lock) return _inner.PeekLast(key); }
        public bool OtherQueuesComplete(TQueueKey key) { lock (_lock) return _inner.OtherQueuesComplete(key); }
    }

    /// <summary>
    /// The rows of one input held by business key until they are matched: one current row per
    /// key, the history rows of the existing dimension, and the arrival order of the keys.
    /// </summary>
    public class RuntimeInputCache
    {
        private static int _nextID;

        /// <summary>One buffer row, copied out (null columns as null).</summary>
        public class RuntimeInputCacheEntry
        {
            public RuntimeInputCacheEntry(PipelineBuffer buffer)
            {
                RowData = new object[buffer.ColumnCount];
                for (int i = 0; i < RowData.Length; i++)
                {
                    object value = buffer[i];
                    BlobColumn blob = value as BlobColumn;
                    if (blob != null)
                        value = blob.IsNull ? null : blob.GetBlobData(0, (int)blob.Length);
                    RowData[i] = value is DBNull ? null : value;
                }
            }

            public object[] RowData { get; private set; }
        }

        private readonly object _lock = new object();
        private readonly Dictionary<KeyStruct, object[]> _currentRows = new Dictionary<KeyStruct, object[]>();
        private readonly Dictionary<KeyStruct, List<object[]>> _historyRows = new Dictionary<KeyStruct, List<object[]>>();
        private readonly Dictionary<KeyStruct, long> _sortOrder = new Dictionary<KeyStruct, long>();
        private readonly List<KeyStruct> _arrivalOrder = new List<KeyStruct>();
        private readonly bool _keepsHistory;
        private volatile bool _complete;
        private ulong _countRows;
        private long _nextSortOrder;

        public RuntimeInputCache(DimensionMergeSCDConfiguration.Input_Type inputType, bool isSorted)
            : this(inputType, false, isSorted)
        {
        }

        public RuntimeInputCache(DimensionMergeSCDConfiguration.Input_Type inputType, bool keepsHistory, bool isSorted)
        {
            InputType = inputType;
            _keepsHistory = keepsHistory;
            IsSorted = isSorted;
            ID = System.Threading.Interlocked.Increment(ref _nextID);
        }

        public int ID { get; private set; }
        public DimensionMergeSCDConfiguration.Input_Type InputType { get; private set; }
        public bool IsSorted { get; private set; }
        public bool IsBufferCacheComplete { get { return _complete; } }
        public DateTime? AuditFirstRowTime { get; private set; }
        public DateTime? AuditLastRowTime { get; private set; }

        /// <summary>All rows ever added.</summary>
        public ulong CountRows { get { lock (_lock) return _countRows; } }

        /// <summary>Keys held now.</summary>
        public int CachedKeys { get { lock (_lock) return _arrivalOrder.Count; } }

        /// <summary>Rows held now.</summary>
        public ulong CachedRows { get { lock (_lock) return (ulong)(_currentRows.Count + _historyRows.Values.Sum(l => l.Count)); } }

        public void SetCacheComplete()
        {
            _complete = true;
        }

        /// <summary>Adds a row under its key; false (nothing added) when the key already has a current row.</summary>
        public bool AddRow(KeyStruct key, object[] rowData, bool isHistory)
        {
            lock (_lock)
            {
                if (!isHistory && _currentRows.ContainsKey(key))
                    return false;
                _countRows++;
                AuditLastRowTime = DateTime.Now;
                if (AuditFirstRowTime == null) AuditFirstRowTime = AuditLastRowTime;
                if (!_sortOrder.ContainsKey(key))
                {
                    _sortOrder[key] = _nextSortOrder++;
                    _arrivalOrder.Add(key);
                }
                if (isHistory && _keepsHistory)
                {
                    List<object[]> rows;
                    if (!_historyRows.TryGetValue(key, out rows))
                        _historyRows[key] = rows = new List<object[]>();
                    rows.Add(rowData);
                }
                else if (!isHistory)
                {
                    _currentRows[key] = rowData;
                }
                return true;
            }
        }

        /// <summary>True or false when known; null while the key may still arrive.</summary>
        public bool? ContainsBusinessKey(KeyStruct key)
        {
            lock (_lock)
            {
                if (_sortOrder.ContainsKey(key)) return true;
            }
            return _complete ? false : (bool?)null;
        }

        /// <summary>The arrival position of the key (its sort order in a sorted input); -1 when not held.</summary>
        public long GetKeySortOrder(KeyStruct key)
        {
            lock (_lock)
            {
                long order;
                return IsSorted && _sortOrder.TryGetValue(key, out order) ? order : -1;
            }
        }

        public object[] GetCurrentRowByKey(KeyStruct key)
        {
            lock (_lock)
            {
                object[] row;
                return _currentRows.TryGetValue(key, out row) ? row : null;
            }
        }

        public List<object[]> GetHistoryRowsByKey(KeyStruct key)
        {
            lock (_lock)
            {
                List<object[]> rows;
                return _historyRows.TryGetValue(key, out rows) ? new List<object[]>(rows) : new List<object[]>();
            }
        }

        /// <summary>Every row held now (current and history).</summary>
        public List<object[]> GetAllRows()
        {
            lock (_lock)
                return _currentRows.Values.Concat(_historyRows.Values.SelectMany(l => l)).ToList();
        }

        /// <summary>Keys held, in arrival order, from the given position on.</summary>
        public List<KeyStruct> GetKeys(int fromIndex)
        {
            lock (_lock)
                return _arrivalOrder.Skip(fromIndex).ToList();
        }

        public void RemoveRow(KeyStruct key)
        {
            lock (_lock)
            {
                if (!_sortOrder.Remove(key)) return;
                _currentRows.Remove(key);
                _historyRows.Remove(key);
                _arrivalOrder.Remove(key);
            }
        }
    }

    /// <summary>Keys of one cache to look up in another.</summary>
    internal class MatchedKeyWorkUnit
    {
        public MatchedKeyWorkUnit(RuntimeInputCache thisCache, RuntimeInputCache otherCache, List<KeyStruct> keysToMatch)
        {
            ThisCache = thisCache;
            OtherCache = otherCache;
            KeysToMatch = keysToMatch;
        }

        public RuntimeInputCache ThisCache { get; private set; }
        public RuntimeInputCache OtherCache { get; private set; }
        public List<KeyStruct> KeysToMatch { get; private set; }
        public bool IsEmpty { get { return KeysToMatch == null || KeysToMatch.Count == 0; } }
    }

    /// <summary>
    /// Hands the match threads their work: the keys of the existing dimension to look up in the
    /// source system, and those of the source system and the special members to look up in the
    /// existing dimension. Keys are handed out while the other cache still fills (the matcher
    /// leaves undetermined ones for later) and again once every cache is complete.
    /// </summary>
    internal class MatchKeyThreadManager
    {
        public delegate void PostDebugInformation(string message, DimensionMergeSCDConfiguration.DebugMessageType messageType);

        private readonly object _lock = new object();
        private readonly RuntimeInputCache[] _caches;
        private readonly RuntimeInputCache[] _others;
        private readonly HashQueue<KeyStruct> _matchedKeys;
        private readonly PostDebugInformation _postDebug;
        private readonly StatisticsStruct _statistics;
        private int _next;

        public MatchKeyThreadManager(RuntimeInputCache existingDimension, RuntimeInputCache specialMembers, RuntimeInputCache sourceSystem, HashQueue<KeyStruct> matchedKeys, PostDebugInformation postDebug, int numThreads, StatisticsStruct statistics)
        {
            _caches = new[] { existingDimension, sourceSystem, specialMembers };
            _others = new[] { sourceSystem, existingDimension, existingDimension };
            _matchedKeys = matchedKeys;
            _postDebug = postDebug;
            _statistics = statistics;
            NumThreads = numThreads;
        }

        public int NumThreads { get; private set; }

        /// <summary>Done when every cache is complete and each key held has been queued as matched.</summary>
        public bool IsWorkDone
        {
            get
            {
                if (!_caches.All(c => c.IsBufferCacheComplete)) return false;
                return _caches.All(c => c.GetKeys(0).All(k => _matchedKeys.Contains(k)));
            }
        }

        /// <summary>The next cache's keys not yet queued; an empty unit when there is nothing to do.</summary>
        public MatchedKeyWorkUnit GetWorkUnit()
        {
            lock (_lock)
            {
                for (int i = 0; i < _caches.Length; i++)
                {
                    int index = (_next + i) % _caches.Length;
                    var keys = _caches[index].GetKeys(0).Where(k => !_matchedKeys.Contains(k)).ToList();
                    if (keys.Count == 0) continue;
                    _next = index + 1;
                    if (_statistics != null)
                    {
                        _statistics.MatchPrepWorkUnitsBuiltAdd(1);
                        _statistics.MatchPrepRowsBuiltIntoWorkUnitsAdd(keys.Count);
                    }
                    if (_postDebug != null)
                        _postDebug("Work unit of " + keys.Count + " keys from " + _caches[index].InputType + " against " + _others[index].InputType, DimensionMergeSCDConfiguration.DebugMessageType.BKMatching);
                    return new MatchedKeyWorkUnit(_caches[index], _others[index], keys);
                }
                return new MatchedKeyWorkUnit(_caches[0], _others[0], new List<KeyStruct>());
            }
        }
    }

    /// <summary>
    /// Hands out new surrogate keys: from the seed (or, unless the seed is guaranteed free, from
    /// the largest key already in the existing dimension and special members), by the increment.
    /// </summary>
    public class RuntimeSurrogateKeyFactory
    {
        private readonly object _lock = new object();
        private readonly DataType _dataType;
        private readonly decimal _increment;
        private readonly bool _seedGuaranteed;
        private readonly DimensionMergeSCDConfiguration.InputColumnDefinition _keyColumn;
        private readonly RuntimeInputCache _existingDimension;
        private readonly RuntimeInputCache _specialMembers;
        private decimal _current;
        private bool _started;
        private decimal _maxSeen;
        private bool _scanned;

        public RuntimeSurrogateKeyFactory(DataType dataType, decimal seed, bool seedGuaranteed, decimal increment, DimensionMergeSCDConfiguration.InputColumnDefinition keyColumn, ref RuntimeInputCache existingDimension, ref RuntimeInputCache specialMembers)
        {
            _dataType = dataType;
            _current = seed;
            _seedGuaranteed = seedGuaranteed;
            _increment = increment == 0 ? 1 : increment;
            _keyColumn = keyColumn;
            _existingDimension = existingDimension;
            _specialMembers = specialMembers;
            _maxSeen = decimal.MinValue;
        }

        /// <summary>
        /// Keys can be handed out once the seed is known: guaranteed, or every row that could hold
        /// a larger key is in (the largest key held is then noted).
        /// </summary>
        public bool IsReady
        {
            get
            {
                if (_seedGuaranteed) return true;
                if (!_existingDimension.IsBufferCacheComplete || (_specialMembers != null && !_specialMembers.IsBufferCacheComplete)) return false;
                lock (_lock)
                {
                    if (!_scanned)
                    {
                        _scanned = true;
                        Observe(_existingDimension, _keyColumn.ExistingDimensionBufferIndex);
                        if (_specialMembers != null) Observe(_specialMembers, _keyColumn.SpecialMembersBufferIndex);
                    }
                }
                return true;
            }
        }

        private void Observe(RuntimeInputCache cache, int index)
        {
            if (index < 0) return;
            foreach (object[] row in cache.GetAllRows())
            {
                object value = row[index];
                if (value == null || value is Guid) continue;
                decimal key = Convert.ToDecimal(value);
                if (key > _maxSeen) _maxSeen = key;
            }
        }

        public object GetNextKey()
        {
            lock (_lock)
            {
                if (!_started)
                {
                    _started = true;
                    if (!_seedGuaranteed && _maxSeen != decimal.MinValue && _maxSeen >= _current)
                        _current = _maxSeen + _increment;
                }
                else
                {
                    _current += _increment;
                }
                return ConvertKey(_current);
            }
        }

        private object ConvertKey(decimal value)
        {
            switch (_dataType)
            {
                case DataType.DT_I1: return (sbyte)value;
                case DataType.DT_I2: return (short)value;
                case DataType.DT_I4: return (int)value;
                case DataType.DT_I8: return (long)value;
                case DataType.DT_UI1: return (byte)value;
                case DataType.DT_UI2: return (ushort)value;
                case DataType.DT_UI4: return (uint)value;
                case DataType.DT_UI8: return (ulong)value;
                case DataType.DT_GUID: return Guid.NewGuid();
                default: return value;
            }
        }
    }

    /// <summary>Compares two columns' data types, with a summary of the difference.</summary>
    public static class DataTypeComparer
    {
        public enum CompareDataTypesStrictness
        {
            /// <summary>Type and length must be the same.</summary>
            Strict,
            /// <summary>Same type; a string may be shorter than the column it is compared to.</summary>
            StringLengths
        }

        public static int CompareDataTypes(IDTSVirtualInputColumn100 column, DataType dataType, int length, CompareDataTypesStrictness strictness, ref string summary)
        {
            return CompareDataTypes(column.DataType, column.Length, dataType, length, strictness, ref summary);
        }

        public static int CompareDataTypes(IDTSVirtualInputColumn100 left, IDTSVirtualInputColumn100 right, CompareDataTypesStrictness strictness, ref string summary)
        {
            return CompareDataTypes(left.DataType, left.Length, right.DataType, right.Length, strictness, ref summary);
        }

        /// <summary>0 when compatible; otherwise the sign of the difference (type first, then length).</summary>
        public static int CompareDataTypes(DataType leftType, int leftLength, DataType rightType, int rightLength, CompareDataTypesStrictness strictness, ref string summary)
        {
            if (leftType != rightType)
            {
                summary = leftType + " vs. " + rightType;
                return ((int)leftType).CompareTo((int)rightType) == 0 ? 1 : ((int)leftType).CompareTo((int)rightType);
            }
            if (leftLength != rightLength)
            {
                bool isString = SSISUtility.DataTypeList.StringValued.Contains(leftType);
                if (strictness == CompareDataTypesStrictness.StringLengths && isString && rightLength <= leftLength)
                {
                    summary = "";
                    return 0;
                }
                summary = leftType + " length " + leftLength + " vs. " + rightLength;
                return leftLength.CompareTo(rightLength);
            }
            summary = "";
            return 0;
        }
    }

    /// <summary>The bytes of a value, in a fixed (little-endian) order.</summary>
    public static class ByteArray
    {
        public static byte[] ToArray(long value) { return BitConverter.GetBytes(value); }
        public static byte[] ToArray(ulong value) { return BitConverter.GetBytes(value); }
        public static byte[] ToArray(int value) { return BitConverter.GetBytes(value); }
        public static byte[] ToArray(uint value) { return BitConverter.GetBytes(value); }
        public static byte[] ToArray(short value) { return BitConverter.GetBytes(value); }
        public static byte[] ToArray(ushort value) { return BitConverter.GetBytes(value); }
        public static byte[] ToArray(double value) { return BitConverter.GetBytes(value); }

        public static byte[] ToArray(decimal value)
        {
            return decimal.GetBits(value).SelectMany(BitConverter.GetBytes).ToArray();
        }
    }
}
