/*
 * Groups rows from related inputs into parent-with-children batches and hands each batch to an
 * IInputCacheWriter through a shared IInputCacheDataProvider. The constructor makes one
 * QueueWrapper per table in the provider's DataSet and builds key comparers from the DataRelations
 * between those tables. AddInputData turns object arrays into DataRows and holds them in a queue's
 * RowsQueue until the key value changes, then moves the finished group to ReadyToSendQueue.
 * SetInputEof flushes the last group. WriteData picks the top-level queues, and WriteQueueData
 * only writes a parent row once every child queue holds that parent's complete set of rows.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

using GarbeNix.TaskFactory.Components.QueueWrappers;


namespace GarbeNix.TaskFactory.Components.CacheWriters
{
    internal class InputCacheWriter
    {
        /// <summary>
        /// Held by AddInputData so that the previous-row comparison and the moves between queues
        /// for one batch are not interleaved with another call.
        /// </summary>
        private readonly object _syncLock = new object();
        private IInputCacheWriter _writer;
        /// <summary>
        /// Keyed by table name, as are _previousRows and _queueRows; AddInputCache adds to all
        /// three together.
        /// </summary>
        internal readonly Dictionary<string, QueueWrapper> _inputQueues;
        /// <summary>
        /// The last row added per input, carried across AddInputData calls so a key group can span
        /// several batches; it is null until the first row arrives.
        /// </summary>
        internal readonly Dictionary<string, DataRow> _previousRows;
        /// <summary>
        /// Per input, the rows gathered for the batch currently being written; filled by
        /// TryGetChildRows and WriteQueueData and cleared after each Write.
        /// </summary>
        private Dictionary<string, List<DataRow>> _queueRows = new Dictionary<string, List<DataRow>>();
        internal IInputCacheDataProvider _cacheProvider;
        private readonly ColumnComparers.GuidColumnComparer.GuidSortAlgorithm _guidSortAlgorithm;

        /// <summary>
        /// Uses SqlGuid ordering when no GUID sort algorithm is given.
        /// </summary>
        public InputCacheWriter(IInputCacheWriter writer, IInputCacheDataProvider provider)
            : this(writer, provider, ColumnComparers.GuidColumnComparer.GuidSortAlgorithm.SqlGuid) { }

        public InputCacheWriter(IInputCacheWriter writer, IInputCacheDataProvider provider, ColumnComparers.GuidColumnComparer.GuidSortAlgorithm guidSortAlgorithm)
        {
            _writer = writer;
            _inputQueues = new Dictionary<string, QueueWrapper>();
            _previousRows = new Dictionary<string, DataRow>();
            _cacheProvider = provider;
            _guidSortAlgorithm = guidSortAlgorithm;

            // With a null provider no queues are built here; inputs can only be registered later
            // through AddInputCache.
            if (_cacheProvider == null)
                return;

            SetupInputsFromCacheProvider(provider);
        }

        private void SetupInputsFromCacheProvider(IInputCacheDataProvider provider)
        {
            foreach (DataTable dt in provider.GetBufferCache().Tables.OfType<DataTable>())
            {
                AddInputCache(dt.TableName, dt);
            }

            // Runs after every table is registered, because it indexes _inputQueues by each table
            // name in the DataSet.
            LoadInputKeyOrdinals();
        }

        /// <summary>
        /// Dictionary.Add throws on a duplicate name, so an input can be registered only once.
        /// </summary>
        internal void AddInputCache(string name, DataTable dt)
        {
            _inputQueues.Add(name, new QueueWrapper(dt));
            dt.TableName = name;
            _previousRows.Add(name, null);
            _queueRows.Add(name, new List<DataRow>());
        }

        /// <summary>
        /// A table with no child relations is marked as a leaf, and its Keys are not assigned here.
        /// Any other table gets one InputKey per parent/child column pair across all of its child
        /// relations. QueueKeyIndex restarts at 0 for each relation. For example, Order(A,B) →
        /// Line(A,B) yields indexes 0 and 1, with ColumnIndex taken from Order's ordinals and
        /// ChildColumnIndex from Line's.
        /// </summary>
        private void LoadInputKeyOrdinals()
        {
            foreach (DataTable dt in _cacheProvider.GetBufferCache().Tables.OfType<DataTable>())
            {
                if (dt.ChildRelations.Count == 0)
                {
                    _inputQueues[dt.TableName].IsLeafLevel = true;
                    continue;
                }

                var inputKeys = new List<ColumnComparers.InputKey>();

                foreach (DataRelation relation in dt.ChildRelations.Cast<DataRelation>())
                {
                    for (int i = 0; i < relation.ParentColumns.Count(); i++)
                    {
                        DataColumn parentColumn = relation.ParentColumns[i];
                        DataColumn childColumn = relation.ChildColumns[i];

                        inputKeys.Add(new ColumnComparers.InputKey
                        {
                            QueueKeyIndex = i,
                            ChildColumnIndex = childColumn.Ordinal,
                            ColumnIndex = parentColumn.Ordinal,
                            Comparer = ColumnComparers.ColumnComparerFactory.CreateComparer(parentColumn.DataType.Name, childColumn.DataType.Name, parentColumn.Ordinal, childColumn.Ordinal, _guidSortAlgorithm)
                        });

                        _inputQueues[dt.TableName].IsLeafLevel = false;
                    }
                }

                _inputQueues[dt.TableName].Keys = inputKeys;
            }
        }

        /// <summary>
        /// Returns null for an unknown input name instead of throwing.
        /// </summary>
        internal ConcurrentQueueWrapper<DataRow> GetReadyToSendQueue(string name)
        {
            if (!_inputQueues.ContainsKey(name))
                return null;

            return _inputQueues[name].ReadyToSendQueue;
        }

        internal ConcurrentQueueWrapper<DataRow> GetInputCacheQueue(string name)
        {
            if (!_inputQueues.ContainsKey(name))
                return null;

            return _inputQueues[name].RowsQueue;
        }

        private List<ColumnComparers.InputKey> GetInputKeys(string name)
        {
            if (!_inputQueues.ContainsKey(name))
                return null;

            return _inputQueues[name].Keys;
        }

        internal Dictionary<string, QueueWrapper> InputQueues { get { return _inputQueues; } }

        /// <summary>
        /// Builds the same kind of keys as LoadInputKeyOrdinals, but for a single relation. It is
        /// used to match a child table's rows against its parent.
        /// </summary>
        private List<ColumnComparers.InputKey> GetRelationKeys(DataRelation relation)
        {
            var keys = new List<ColumnComparers.InputKey>();

            for (int i = 0; i < relation.ParentColumns.Length; i++)
            {
                DataColumn parentColumn = relation.ParentColumns[i];
                DataColumn childColumn = relation.ChildColumns[i];

                keys.Add(new ColumnComparers.InputKey
                {
                    QueueKeyIndex = i,
                    ChildColumnIndex = childColumn.Ordinal,
                    ColumnIndex = parentColumn.Ordinal,
                    Comparer = ColumnComparers.ColumnComparerFactory.CreateComparer(parentColumn.DataType.Name, childColumn.DataType.Name, parentColumn.Ordinal, childColumn.Ordinal, _guidSortAlgorithm)
                });
            }

            return keys;
        }

        public void AddInputData(string name, List<Object[]> data)
        {
            QueueWrapper queue = _inputQueues[name];
            DataTable tableDef = _cacheProvider.GetInputCacheTable(name);

            if (queue == null)
                throw new ArgumentException(string.Format("Queue for input {0} does not exist.", name));

            if (tableDef == null)
                throw new ArgumentException(string.Format("Datatable for input {0} does not exist.", name));


            List<ColumnComparers.InputKey> inputKeys = queue.Keys;
            // A leaf input has no keys of its own, so it uses the keys of its first parent
            // relation.
            if (inputKeys == null && tableDef.ParentRelations.Count > 0)
            {
                inputKeys = GetRelationKeys(tableDef.ParentRelations[0]);
            }

            bool isLeafLevel = queue.IsLeafLevel;

            // Example with keys 1,1,2: the first row has no previous row, so it only enters
            // RowsQueue. The second row has the same key. The third row differs, so both key-1
            // rows move to ReadyToSendQueue and the key-2 row waits for a later key change or for
            // SetInputEof.
            lock (_syncLock)
            {
                foreach (var row in data)
                {
                    DataRow dr = tableDef.NewRow();

                    for (int i = 0; i < row.Length; i++)
                    {
                        dr[i] = row[i];
                    }

                    // With no keys at all, every row counts as a new parent, so each previous row
                    // is released as soon as the next one arrives.
                    bool newParent = inputKeys == null;

                    if (_previousRows[tableDef.TableName] != null && inputKeys != null)
                    {
                        // A leaf compares its own columns from the parent relation
                        // (ChildColumnIndex). A parent table compares its own key columns
                        // (ColumnIndex).
                        if (isLeafLevel)
                            newParent = inputKeys.Any(inputKey => !dr[inputKey.ChildColumnIndex].Equals(_previousRows[tableDef.TableName][inputKey.ChildColumnIndex]));
                        else
                            newParent = inputKeys.Any(inputKey => !dr[inputKey.ColumnIndex].Equals(_previousRows[tableDef.TableName][inputKey.ColumnIndex]));
                    }

                    //All rows currently in the rows queue belong to the previous parent key so we move them
                    //to the readyToSend queue and continue on
                    if (newParent)
                    {
                        while (queue.RowsQueue.Any())
                        {
                            queue.ReadyToSendQueue.Enqueue(queue.RowsQueue.Dequeue());
                        }
                    }

                    queue.RowsQueue.Enqueue(dr);
                    _previousRows[tableDef.TableName] = dr;
                }
            }
        }

        /// <summary>
        /// Releases the final group, which no later key change would move. IsEof then lets
        /// TryGetChildRows treat an empty ready queue as complete.
        /// </summary>
        public void SetInputEof(string inputName)
        {
            QueueWrapper queue = _inputQueues[inputName];

            while (queue.RowsQueue.Any())
            {
                queue.ReadyToSendQueue.Enqueue(queue.RowsQueue.Dequeue());
            }

            queue.IsEof = true;
        }

        public void StartWriter()
        {
            _writer.StartWriter();
        }

        public void FinishWriter()
        {
            _writer.FinishWriter();
        }

        public void WriteData()
        {
            // Throws when no input has been registered.
            if (_inputQueues.Count == 0)
                throw new Exception("Cannot start WriteData without called AddInputQueue first.");

            // With several top-level queues, each one that has ready rows is written. Otherwise
            // only the first top-level queue with ready rows is written.
            if (_inputQueues.Count(x => x.Value.IsTopLevel) > 1)
            {
                foreach (var queueRelation in _inputQueues.Where(x => x.Value.IsTopLevel))
                {
                    if (queueRelation.Value.ReadyToSendQueue.Any())
                        WriteQueueData(queueRelation.Value, null);
                }
            }
            else
            {
                QueueWrapper currentWriteQueue = null;

                currentWriteQueue = _inputQueues.FirstOrDefault(x => x.Value.IsTopLevel && x.Value.ReadyToSendQueue.Any()).Value;

                if (currentWriteQueue != null)
                {
                    WriteQueueData(currentWriteQueue, null);
                }
            }
        }

        internal void WriteQueueData(QueueWrapper queue, DataRow parentDataRow)
        {
            // Locks the provider because its cache is filled, written and cleared as one sequence.
            // Only the two branches below act; a call with a non-null parentDataRow does nothing.
            lock (_cacheProvider)
            {
                // A top-level table with no children sends all of its ready rows in a single
                // Write, then clears the provider.
                if (queue.IsTopLevel && queue.TableDefinition.ChildRelations.Count == 0)
                {
                    while (queue.ReadyToSendQueue.Any())
                    {
                        _cacheProvider.AddRow(queue.Name, queue.ReadyToSendQueue.Dequeue());
                    }

                    _writer.Write(_cacheProvider);
                    _cacheProvider.ClearCache();
                }
                else if (queue.TableDefinition.ChildRelations.Count > 0 && parentDataRow == null)
                {
                    // Each parent row is written on its own Write, together with the child rows
                    // gathered for it.
                    while (queue.ReadyToSendQueue.Any())
                    {
                        DataRow checkRow = queue.ReadyToSendQueue.Peek();

                        bool hasAllChildren = true;
                        List<DataRow> subQueueRows;

                        //Ensures that all child queues can work on the current row from queueWrapper
                        foreach (DataRelation dr in queue.TableDefinition.ChildRelations.OfType<DataRelation>())
                        {
                            QueueWrapper childQueue = _inputQueues[dr.ChildTable.TableName];

                            hasAllChildren = TryGetChildRows(checkRow, childQueue, out subQueueRows);

                            if (!hasAllChildren)
                                break;
                        }

                        // The parent row stays queued for a later call. Child rows already moved
                        // into _queueRows by relations checked earlier remain there and go out
                        // with the next successful Write.
                        if (!hasAllChildren)
                            return;

                        checkRow = queue.ReadyToSendQueue.Dequeue();
                        _queueRows[queue.Name].Add(checkRow);

                        foreach (var chidQueueRow in _queueRows)
                        {
                            // Every input's gathered rows are added, including those from deeper
                            // levels collected by recursion.
                            _cacheProvider.AddRows(chidQueueRow.Key, chidQueueRow.Value.ToArray());
                        }
                        _writer.Write(_cacheProvider);

                        foreach (var chidQueueRow in _queueRows)
                        {
                            chidQueueRow.Value.Clear();
                        }

                        _cacheProvider.ClearCache();
                    }
                }
            }
        }

        /// <summary>
        /// Returns false while the child queue is empty and more input may still come. Each ready
        /// child row is compared with the parent using the keys of the child's first parent
        /// relation. A result of 0 means the row belongs to this parent: its own children are
        /// checked recursively, then it is collected. A negative result stops the scan and leaves
        /// the row for a later parent. A positive result discards the row.
        /// </summary>
        private bool TryGetChildRows(DataRow parentDataRow, QueueWrapper queue, out List<DataRow> list)
        {
            list = new List<DataRow>();

            if (!queue.ReadyToSendQueue.Any() && !queue.IsEof)
                return false;

            List<ColumnComparers.InputKey> inputKeys = GetRelationKeys(queue.TableDefinition.ParentRelations[0]);

            //We have items in the rows queue still to send to the queue destinations
            while (queue.ReadyToSendQueue.Any())
            {
                DataRow checkRow = queue.ReadyToSendQueue.Peek();

                int rowMatchSimilarity = 0;

                rowMatchSimilarity = CheckForRowMatch(inputKeys, parentDataRow, checkRow);

                //If we have a row that could possibly be another sibling row from our parent dataset
                if (rowMatchSimilarity == 0)
                {
                    if (queue.TableDefinition.ChildRelations.Count > 0)
                    {
                        foreach (DataRelation dr in queue.TableDefinition.ChildRelations.OfType<DataRelation>())
                        {
                            QueueWrapper childQueue = _inputQueues[dr.ChildTable.TableName];

                            if (!TryGetChildRows(checkRow, childQueue, out list))
                                return false;
                        }
                    }

                    checkRow = queue.ReadyToSendQueue.Dequeue();
                    _queueRows[queue.Name].Add(checkRow);
                }
                //If we have a row that could possibly be of a new parent so we know our sub-cache has all
                //the children rows currently for the subtree
                else if (rowMatchSimilarity < 0) //Different Parent Key
                {
                    return true;
                }
                else
                {
                    //just discard this row and move on
                    queue.ReadyToSendQueue.Dequeue();
                }
            }

            // Because AddInputData releases a key group only after the key changes or at EOF,
            // running out of ready rows after matches still means the group has been fully
            // collected.
            return true;
        }

        /// <summary>
        /// The sum breaks at the first nonzero key, so the result is the first nonzero comparison
        /// in key order. For example, keys (A,B) with parent (5,7) and child (5,9) return the
        /// result for B. An empty key list returns 0, so every row matches.
        /// </summary>
        private static int CheckForRowMatch(List<ColumnComparers.InputKey> keys, DataRow parentDataRow, DataRow currentRow)
        {
            int rowMatch = 0;

            //Multiple keys per row are possible, this checks each key starting from the most significent key
            //to make sure we don't scan too far down if there are multiple keys per row
            for (int i = 0; i < keys.Count; i++)
            {
                rowMatch += keys[i].Comparer.Compare(parentDataRow, currentRow);

                if (rowMatch != 0)
                    break;
            }

            return rowMatch;
        }
    }
}
