/*
 * Groups incoming rows from several related inputs and hands them to an IInputCacheWriter one
 * group at a time. Each cached DataTable gets a QueueWrapper. AddInputData adds rows to that
 * table's RowsQueue and moves the pending rows to ReadyToSendQueue when the key values change;
 * SetInputEof moves the remainder. WriteData calls StartWriter, then uses WriteQueueData to walk
 * from top-level queues down the DataRelations, gathering matching child rows into the cache
 * provider, writing, then clearing the cache. It ends with FinishWriter. The input side and the
 * writing side share these queues, and the writer polls every 100 ms until rows arrive or an input
 * ends.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using GarbeNix.TaskFactory.Components.ColumnComparers;
using GarbeNix.TaskFactory.Components.QueueWrappers;
using GarbeNix.TaskFactory.Components.CacheWriters;
using System.Globalization;
using System.Threading;

namespace GarbeNix.TaskFactory.Components.Transforms.PackData
{
    internal class InputCacheWriter
	{
        #region Private Variables

        /// <summary>
        /// Receives StartWriter, then Write for each group, then FinishWriter.
        /// </summary>
        private IInputCacheWriter _writer;

        internal readonly Dictionary<string, QueueWrapper> _inputQueues;
        /// <summary>
        /// Last row added per input, compared with the next row to detect a key change; null until
        /// the first row arrives.
        /// </summary>
        internal readonly Dictionary<string, DataRow> _previousRows;
        internal IInputCacheDataProvider _cacheProvider;
        #endregion
        #region Constructor
        
        public InputCacheWriter(IInputCacheWriter writer, IInputCacheDataProvider provider)
        {
            _writer = writer;
            _inputQueues = new Dictionary<string, QueueWrapper>();
            _previousRows = new Dictionary<string, DataRow>();
            _cacheProvider = provider;

            // A null provider leaves both dictionaries empty, so queues can then only come from
            // AddInputCache.
            if (_cacheProvider == null)
            {
                return;
            }

            SetupInputsFromCacheProvider(provider);
        }

        private void SetupInputsFromCacheProvider(IInputCacheDataProvider provider)
        {
            foreach (DataTable dt in provider.GetBufferCache().Tables.OfType<DataTable>())
            {
                AddInputCache(dt.TableName, dt);
            }

            // Runs after every table has a queue, because it looks up the queue of each table.
            LoadInputKeyOrdinals();
        }

        internal void AddInputCache(string name, DataTable dt)
        {
            // Dictionary.Add throws on a duplicate name, so each input can be registered only
            // once.
            _inputQueues.Add(name, new QueueWrapper(dt));
            dt.TableName = name;
            _previousRows.Add(name, null);
        }

        /// <summary>
        /// Tables with no child relations are marked as leaves. For every other table, one InputKey
        /// per parent/child column pair is appended, relation by relation, and QueueKeyIndex
        /// restarts at 0 for each relation. For example, relation A with one column and relation B
        /// with two columns give the keys A0, B0, B1.
        /// </summary>
        private void LoadInputKeyOrdinals()
        {
            foreach (DataTable inputTable in _cacheProvider.GetBufferCache().Tables.OfType<DataTable>())
            {
                if (inputTable.ChildRelations.Count == 0)
                {
                    _inputQueues[inputTable.TableName].IsLeafLevel = true;
                    continue;
                }

                List<InputKey> keys = new List<InputKey>();
                foreach (DataRelation relation in inputTable.ChildRelations.Cast<DataRelation>())
                {
                    for (int i = 0; i < relation.ParentColumns.Count();  i++ )
                    {
                        DataColumn parentColumn = relation.ParentColumns[i];
                        DataColumn childColumn = relation.ChildColumns[i];

                        keys.Add(new InputKey
                                     {
                                         QueueKeyIndex = i,
                                         ChildColumnIndex = childColumn.Ordinal,
                                         ColumnIndex = parentColumn.Ordinal,
                                         Comparer =
                                             ColumnComparerFactory.CreateComparer(parentColumn.DataType.Name,
                                                                                  childColumn.DataType.Name,
                                                                                  parentColumn.Ordinal,
                                                                                  childColumn.Ordinal)
                                     });
                        _inputQueues[inputTable.TableName].IsLeafLevel = false;
                    }
                }

                // Keys is assigned only for tables that have child relations.
                _inputQueues[inputTable.TableName].Keys = keys;
            }
        }

        internal ConcurrentQueueWrapper<DataRow> GetReadyToSendQueue(string name)
        {
            // An unknown input name returns null instead of throwing.
            if(!_inputQueues.ContainsKey(name))
            {
                return null;
            }
            return _inputQueues[name].ReadyToSendQueue;
        }

        internal ConcurrentQueueWrapper<DataRow> GetInputCacheQueue(string name)
        {
            if(!_inputQueues.ContainsKey(name))
            {
                return null;
            }
            return _inputQueues[name].RowsQueue;
        }

        private List<InputKey> GetInputKeys(string name)
        {
            if (!_inputQueues.ContainsKey(name))
            {
                return null;
            }
            return _inputQueues[name].Keys;
        }

        /// <summary>
        /// The parent table's key list holds the keys of all its child relations in turn; this
        /// returns the part that belongs to the given relation.
        /// </summary>
        private List<InputKey> GetRelationKeys(DataRelation relation)
        {
            IEnumerable<DataRelation> siblingRelations = relation.ParentTable.ChildRelations.Cast<DataRelation>();
            // The skip count is the sum of the parent-column counts of the relations listed before
            // this one. With relations A (1 column) and B (2 columns), B's keys skip 1 and take 2.
            return GetInputKeys(relation.ParentTable.TableName)
                .Skip(siblingRelations.TakeWhile(r => r != relation).Sum(r => r.ParentColumns.Length))
                .Take(relation.ParentColumns.Length)
                .ToList();
        }

        internal Dictionary<string, QueueWrapper> InputQueues
        {
            get { return _inputQueues; }
        }

        #endregion

        /// <summary>
        /// Copies each object[] into a new DataRow by position, so the array order must match the
        /// table's column order.
        /// </summary>
        public void AddInputData(string name, List<object[]> data)
        {
            QueueWrapper wrapper = _inputQueues[name];
            DataTable currentDefinition = _cacheProvider.GetInputCacheTable(name);

            if(wrapper == null)
            {
                throw new ArgumentException(
                    string.Format(CultureInfo.InvariantCulture, "Queue for input {0} does not exist.", name));
            }

            if(currentDefinition == null)
            {
                throw new ArgumentException(
                    string.Format(CultureInfo.InvariantCulture, "Datatable for input {0} does not exist.", name));
            }

            List<InputKey> keys = wrapper.Keys;

            // A table without its own keys uses the keys of its first parent relation only.
            if (keys == null && currentDefinition.ParentRelations.Count > 0)
            {
                keys = GetRelationKeys(currentDefinition.ParentRelations[0]);
            }

            bool leafLevel = wrapper.IsLeafLevel;

            foreach (object[] inputRow in data)
            {
                DataRow dr = currentDefinition.NewRow();
                for (int i = 0; i < inputRow.Length; i++)
                {
                    dr[i] = inputRow[i];
                }

                // With no keys, each new row moves all earlier pending rows to ReadyToSendQueue.
                bool sendToPack = keys == null; // if we don't have any keys, just assume we are top level
                
                if (_previousRows[currentDefinition.TableName] != null && keys != null)
                {
                    // we only run into issues on top previous group level
                    if (leafLevel)
                    {
                         // For a leaf, the keys come from the parent relation, so ChildColumnIndex
                         // points into this table. For other tables, ColumnIndex does. For
                         // example, if the previous key was 5 and the new row's key is 6, the
                         // group for key 5 is released.
                         sendToPack = keys.Any(inputKey => !object.Equals(dr[inputKey.ChildColumnIndex], _previousRows[currentDefinition.TableName][inputKey.ChildColumnIndex]));

                    }
                    else
                    {
                        sendToPack = keys.Any(
                            inputKey => !object.Equals(dr[inputKey.ColumnIndex], _previousRows[currentDefinition.TableName][inputKey.ColumnIndex]));
                    }
                }

                // The released group goes out first, and the new row starts the next group. The
                // last group therefore waits for a later key change or for SetInputEof.
                if(sendToPack)
                {
                    while (wrapper.RowsQueue.Any())
                    {
                        wrapper.ReadyToSendQueue.Enqueue(wrapper.RowsQueue.Dequeue());
                    }
                }

                wrapper.RowsQueue.Enqueue(dr);
                _previousRows[currentDefinition.TableName] = dr;
            }
        }

        /// <summary>
        /// Releases the last pending group, then marks the input ended. Setting IsEof after the
        /// flush means a waiting writer never sees the end without those rows.
        /// </summary>
        public void SetInputEof(string inputName)
        {
            QueueWrapper wrapper = _inputQueues[inputName];

            while (wrapper.RowsQueue.Any())
            {
                wrapper.ReadyToSendQueue.Enqueue(wrapper.RowsQueue.Dequeue());
            }

            wrapper.IsEof = true;
        }

        public void WriteData()
        {
            // StartWriter is called only after at least one input queue exists.
            if(_inputQueues.Count == 0)
            {
                throw new Exception("Cannot start WriteData without called AddInputQueue first.");
            }
            _writer.StartWriter();

            //if we have multiple top level inputs, scan all queues, send all to packer
            if (_inputQueues.Count(x=>x.Value.IsTopLevel) > 1)
            {
                // With several top-level queues, each one that has ready rows is drained in turn
                // with no parent row. This repeats until every top-level queue is ended and empty.
                IEnumerable<KeyValuePair<string, QueueWrapper>> v;
                do
                {
                    v = _inputQueues.Where(x => x.Value.IsTopLevel);
                    foreach (KeyValuePair<string, QueueWrapper> queue in v)
                    {
                        if (queue.Value.ReadyToSendQueue.Any())
                        {
                            WriteQueueData(queue.Value, null);
                        }
                    }
                }
                while (!v.All(queue => !queue.Value.ReadyToSendQueue.Any() && queue.Value.IsEof));
            }
            else
            {
                //find top level queue
                QueueWrapper queue = null;
                // Otherwise, poll every 100 ms until a top-level queue has ready rows or every
                // input has ended. WriteQueueData is then called once and waits for later rows
                // itself.
                while (true)
                {
                    queue = _inputQueues.FirstOrDefault(x => x.Value.IsTopLevel && x.Value.ReadyToSendQueue.Any()).Value;
                    if (queue != null)
                    {
                        break;
                    }

                    if (_inputQueues.All(x => x.Value.IsEof))
                    {
                        break;
                    }
                    Thread.Sleep(100);
                }

                // If every input ended with nothing ready, no Write happens, but FinishWriter
                // still runs.
                if(queue != null)
                {
                    WriteQueueData(queue, null);
                }
            }
            _writer.FinishWriter();
        }

        /// <summary>
        /// Handles three cases. A top-level queue with no children writes each row as its own
        /// group. A queue with children and no parent row adds every one of its rows and their
        /// descendants to the cache, then writes once after its input ends. A child queue given a
        /// parent row takes the rows matching that parent.
        /// </summary>
        internal void WriteQueueData(QueueWrapper queue, DataRow parentDataRow)
        {
            if (queue.IsTopLevel && queue.TableDefinition.ChildRelations.Count == 0)
            {
                //parent has no children for the outer queue, process while getting rows
                while (queue.ReadyToSendQueue.Any())
                {
                    _cacheProvider.AddRow(queue.Name, queue.ReadyToSendQueue.Dequeue());
                    _writer.Write(_cacheProvider);
                    // Clearing after each Write makes the next row start from an empty cache.
                    _cacheProvider.ClearCache();

                    // Waiting keeps the loop going until more rows arrive or the input ends.
                    if (!queue.ReadyToSendQueue.Any())
                    {
                        WaitForRows(queue);
                    }

                }
                return;
            }

            // some levels don't have a parent so they can stack up any number of children rows
            // need to skip this processing if this is the case
            if (queue.TableDefinition.ChildRelations.Count > 0 && parentDataRow == null)
            {
                if (!queue.ReadyToSendQueue.Any() && !queue.IsEof)
                {
                    WaitForRows(queue);
                }

                // top level queues with child relations

                while (queue.ReadyToSendQueue.Any())
                {
                    DataRow dr = queue.ReadyToSendQueue.Dequeue();
                    _cacheProvider.AddRow(queue.Name, dr);

                    foreach (DataRelation relation in queue.TableDefinition.ChildRelations.OfType<DataRelation>())
                    {
                        var childQueue = _inputQueues[relation.ChildTable.TableName];
                        // Each dequeued row becomes the parent row for every child relation's
                        // queue.
                        WriteQueueData(childQueue, dr);
                    }

                    if (!queue.ReadyToSendQueue.Any())
                    {
                        WaitForRows(queue);
                    }
                }

                _writer.Write(_cacheProvider);
                _cacheProvider.ClearCache();
                return;
            }

            if (queue.TableDefinition.ParentRelations.Count > 0 && parentDataRow != null)
            {
                if (!queue.ReadyToSendQueue.Any() && !queue.IsEof)
                {
                    WaitForRows(queue);
                }

                // Child rows are matched using the keys of their own relation in the parent
                // table's queue.
                List<InputKey> keys = GetRelationKeys(queue.TableDefinition.ParentRelations[0]);

                while (queue.ReadyToSendQueue.Any())
                {
                    // Peek rather than Dequeue, so a row that belongs to a later parent stays
                    // queued.
                    DataRow currentRow = queue.ReadyToSendQueue.Peek();

                    // Compare(parent, child) returns 0 to take the row, a negative value to stop
                    // because the row belongs to a later parent, and a positive value to discard
                    // it. For example, parent key 5 with child keys 4, 5, 5, 6 drops 4, takes both
                    // 5s, and stops at 6. This requires child rows to arrive in the same key order
                    // as the parents.
                    int compareResult = CheckForRowMatch(keys, parentDataRow, currentRow);
                    if (compareResult == 0)
                    {
                        // They match, remove from queue, add to cache, check for children, move on
                        DataRow childDataRow = queue.ReadyToSendQueue.Dequeue();
                        // currentRow and childDataRow are the same row, first peeked and then
                        // dequeued.
                        _cacheProvider.AddRow(queue.Name, currentRow);

                        if (queue.TableDefinition.ChildRelations.Count > 0)
                        {
                            foreach (DataRelation relation in queue.TableDefinition.ChildRelations.OfType<DataRelation>())
                            {
                                QueueWrapper childQueue = _inputQueues[relation.ChildTable.TableName];
                                // A child queue is visited while it has ready rows or its input
                                // is still open; the call waits for rows in the second case.
                                if (childQueue.ReadyToSendQueue.Any() || !childQueue.IsEof)
                                {
                                    WriteQueueData(childQueue, childDataRow);
                                }
                            }
                        }
                        
                    }
                    else
                    {
                        if (compareResult < 0)
                        {
                            // Stop here, don't have all the rows that are possible
                            return;
                        }
                        if (compareResult > 0)
                        {
                            // Drop this row, it doesn't belong to current group
                            queue.ReadyToSendQueue.Dequeue();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Polls every 100 ms and returns once the queue has ready rows or its input has ended.
        /// </summary>
        private void WaitForRows(QueueWrapper queue)
        {
            while (true)
            {
                // check and make sure we have rows before entering another queue, 
                // but only if we haven't handled all rows (IsEof)
                bool waitForData = false;
                lock (_syncLock)
                {
                    // Both conditions are read together under _syncLock.
                    waitForData = !queue.ReadyToSendQueue.Any() && !queue.IsEof;
                }

                if (!waitForData)
                { 
                    break;
                }

                Thread.Sleep(100);

            }
            
        }

        /// <summary>
        /// With one key this returns that comparer's result; with several keys the first
        /// non-zero result is returned.
        /// </summary>
        private static int CheckForRowMatch(List<InputKey> keys, DataRow parentDataRow, DataRow currentRow)
        {
            // An empty key list returns 0, so every row counts as a match.
            int compareResult = 0;
            for (int i = 0; i < keys.Count; i++)
            {
                // ComparisonGreater will be > 0, ComparisonEqual = 0, ComparisonLessThen will be < 0
                compareResult = keys[i].Comparer.Compare(parentDataRow, currentRow);
                if (compareResult != 0)
                {
                    break;
                }
            }

            return compareResult;
        }

        #region SyncLock
        /// <summary>
        /// Lock object used by WaitForRows.
        /// </summary>
        private readonly object _syncLock = new object();
        #endregion
    } 
}
