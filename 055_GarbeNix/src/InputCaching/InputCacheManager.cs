/*
 * Regroups incoming pipeline rows per input and writes each root row to an input cache together
 * with the related child rows matched to it. Queues are built from the provider's buffer-cache
 * DataSet, with comparer keys taken from its DataRelations. AddInputRows keeps each key group in
 * PendingRows and moves it to ReadyRows once a row with a different key arrives; CompleteTable
 * does the same for the last group and marks the input finished. WriteData and WriteTable then
 * match ready parent rows against ready child rows, collect each matched family in _currentChilds,
 * hand it to the provider and writer, and clear both for the next parent.
 */
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.Components.CacheWriters;
using GarbeNix.TaskFactory.Components.ColumnComparers;
using GarbeNix.TaskFactory.Components.QueueWrappers;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace InputCaching
{
    /// <summary>
    /// Holds one TableNode per input name; every lookup below expects the name to match a table
    /// name in the provider's buffer cache.
    /// </summary>
    class InputCacheManager
    {
        /// <summary>
        /// Serializes AddInputRows so rows from concurrent callers are not interleaved within a
        /// queue.
        /// </summary>
        private readonly object _lock = new object();
        private IInputCacheWriter _cacheWriter;

        /// <summary>
        /// Keyed by input name; AddInputRows and CompleteTable index it directly, so an unknown
        /// name throws KeyNotFoundException there, while GetOutputQueue and GetInputQueue return
        /// null.
        /// </summary>
        internal readonly Dictionary<string, TableNode> tableQueues;
        /// <summary>
        /// Most recently added row per input, or null before the first row; AddInputRows compares
        /// each new row against it to detect a key change.
        /// </summary>
        internal readonly Dictionary<string, DataRow> lastRows;
        /// <summary>
        /// Rows collected for the parent row being written, grouped by input name; filled by
        /// WriteTable and IsRecordComplete and emptied after each write.
        /// </summary>
        private Dictionary<string, List<DataRow>> _currentChilds = new Dictionary<string, List<DataRow>>();
        /// <summary>
        /// Key list per DataRelation name, in the relation's column order; child tables without
        /// their own keys use these.
        /// </summary>
        private readonly Dictionary<string, List<InputKey>> _relationKeys = new Dictionary<string, List<InputKey>>();
        internal IInputCacheDataProvider dataProvider;

        private readonly GuidColumnComparer.GuidSortAlgorithm _guidSortAlgorithm;

        public InputCacheManager(IInputCacheWriter cacheWriter, IInputCacheDataProvider cache)
            : this(cacheWriter, cache, GuidColumnComparer.GuidSortAlgorithm.SqlGuid)
        {
        }

        /// <summary>
        /// With a null provider no queues or keys are built, so tables must be added later through
        /// AddTableQueue.
        /// </summary>
        public InputCacheManager(IInputCacheWriter cacheWriter, IInputCacheDataProvider cache, GuidColumnComparer.GuidSortAlgorithm guidSortAlgorithm)
        {
            _cacheWriter = cacheWriter;
            tableQueues = new Dictionary<string, TableNode>();
            lastRows = new Dictionary<string, DataRow>();

            dataProvider = cache;
            _guidSortAlgorithm = guidSortAlgorithm;

            if(dataProvider == null)
            {
                return;
            }

            InitializeQueues(cache);
        }

        private void InitializeQueues(IInputCacheDataProvider cache)
        {
            foreach (DataTable table in cache.GetBufferCache().Tables.OfType<DataTable>())
            {
                AddTableQueue(table.TableName, table);
            }

            InitializeKeys();
        }

        /// <summary>
        /// Dictionary.Add throws on a duplicate input name before the table is renamed, so a failed
        /// call leaves the table name unchanged. The rename keeps TableName equal to the key used
        /// by later lookups.
        /// </summary>
        internal void AddTableQueue(string inputName, DataTable tableDefinition)
        {
            tableQueues.Add(inputName, new TableNode(tableDefinition));
            tableDefinition.TableName = inputName;

            lastRows.Add(inputName, null);
            _currentChilds.Add(inputName, new List<DataRow>());
        }

        /// <summary>
        /// For each table with child relations, builds one InputKey per parent/child column pair,
        /// so a table with two relations gets the keys of both in one list, while each relation's
        /// own subset goes to _relationKeys.
        /// </summary>
        private void InitializeKeys()
        {
            foreach(DataTable table in dataProvider.GetBufferCache().Tables.OfType<DataTable>())
            {
                //leaf level table, no keys
                if (table.ChildRelations.Count == 0)
                {
                    tableQueues[table.TableName].IsLeafLevel = true;
                    continue;
                }

                List<InputKey> keys = new List<InputKey>();
                foreach(DataRelation relation in table.ChildRelations.Cast<DataRelation>())
                {
                    List<InputKey> relationKeys = new List<InputKey>();
                    // ParentColumns and ChildColumns are read pairwise by index i, so
                    // QueueKeyIndex restarts at 0 for each relation.
                    for(int i = 0; i < relation.ParentColumns.Count(); i++)
                    {
                        DataColumn parentColumn = relation.ParentColumns[i];
                        DataColumn childColumn = relation.ChildColumns[i];

                        keys.Add(new InputKey
                        {
                            QueueKeyIndex = i, 
                            ChildColumnIndex = childColumn.Ordinal,
                            ColumnIndex = parentColumn.Ordinal, 
                            Comparer = ColumnComparerFactory.CreateComparer(parentColumn.DataType.Name, childColumn.DataType.Name,
                            parentColumn.Ordinal, childColumn.Ordinal, _guidSortAlgorithm)
                        });

                        // The same InputKey instance is shared between the table's key list and
                        // the relation's list.
                        relationKeys.Add(keys[keys.Count - 1]);

                        tableQueues[table.TableName].IsLeafLevel = false;
                    }
                    _relationKeys[relation.RelationName] = relationKeys;
                }

                tableQueues[table.TableName].Keys = keys;
            }
        }

        /// <summary>
        /// ReadyRows holds only closed key groups, which is what WriteTable consumes.
        /// </summary>
        internal ConcurrentQueueWrapper<DataRow> GetOutputQueue(string inputName)
        {
            if (!tableQueues.ContainsKey(inputName))
            {
                return null;
            }

            return tableQueues[inputName].ReadyRows;
        }

        internal ConcurrentQueueWrapper<DataRow> GetInputQueue(string inputName)
        {
            if (!tableQueues.ContainsKey(inputName))
            {
                return null;
            }

            return tableQueues[inputName].PendingRows;
        }

        private List<InputKey> GetInputKeys(string inputName)
        {
            if (!tableQueues.ContainsKey(inputName))
            {
                return null;
            }

            return tableQueues[inputName].Keys;
        }

        internal Dictionary<string, TableNode> TableQueues
        {
            get
            {
                return tableQueues;
            }
        }


        /// <summary>
        /// Copies each object array into a new DataRow by column position, so the array must be in
        /// the table's column order and no longer than its column count.
        /// </summary>
        public void AddInputRows(string inputName, List<object[]> rows)
        {
            TableNode queue = tableQueues[inputName];
            DataTable tableDefinition = dataProvider.GetInputCacheTable(inputName);

            if (queue == null)
                throw new ArgumentException(string.Format("Queue for input {0} does not exist.", inputName));

            if (tableDefinition == null)
                throw new ArgumentException(string.Format("Datatable for input {0} does not exist.", inputName));

            List<InputKey> keys = queue.Keys;

            // A table without its own keys borrows the keys of its first parent relation, so its
            // rows are grouped by the parent key values.
            if (keys == null)
            {
                if (tableDefinition.ParentRelations.Count > 0)
                {
                    keys = _relationKeys[tableDefinition.ParentRelations[0].RelationName];
                }
            }

            bool IsLeafLevel = queue.IsLeafLevel;

            lock (_lock)
            {
                foreach (object[] curRow in rows)
                {
                    DataRow newRow = tableDefinition.NewRow();
                    for (int i = 0; i < curRow.Length; i++)
                    {
                        newRow[i] = curRow[i];
                    }

                    // keysSet marks a group boundary. Without any keys every row closes the
                    // previous one; with keys the first row never does, since there is no last row
                    // yet.
                    bool keysSet = keys == null;

                    if (lastRows[tableDefinition.TableName] != null)
                    {
                        // A leaf table uses the borrowed parent-relation keys, so it reads the
                        // child-side ordinals; a table with its own keys reads the parent-side
                        // ordinals, which are its own columns. Any single differing column is a
                        // boundary, compared with object.Equals on the boxed values.
                        if(IsLeafLevel && keys != null)
                        {
                            //make sure the data is within the same group
                            keysSet = keys.Any(key => !newRow[key.ChildColumnIndex].Equals(lastRows[tableDefinition.TableName][key.ChildColumnIndex]));
                        }
                        else if(keys != null)
                        {
                            //make sure the data is within the same group
                            keysSet = keys.Any(key => !newRow[key.ColumnIndex].Equals(lastRows[tableDefinition.TableName][key.ColumnIndex]));
                        }
                    }

                    // Example with a key on column 0 and rows 1, 1, 2: the first two wait in
                    // PendingRows; the third differs, so both move to ReadyRows and the third row
                    // starts a new pending group.
                    if (keysSet)
                    {
                        while (queue.PendingRows.Any())
                        {
                            queue.ReadyRows.Enqueue(queue.PendingRows.Dequeue());
                        }
                    }

                    queue.PendingRows.Enqueue(newRow);
                    lastRows[tableDefinition.TableName] = newRow;
                }

            }
        }

        /// <summary>
        /// The last group never sees a key change, so this releases it; IsEof then lets WriteTable
        /// and IsRecordComplete stop waiting on an empty queue.
        /// </summary>
        public void CompleteTable(string cInput)
        {
            var input = tableQueues[cInput];
            while(input.PendingRows.Any())
            {
                input.ReadyRows.Enqueue(input.PendingRows.Dequeue());
            }

            input.IsEof = true;
        }

        public void StartWriting()
        {
            _cacheWriter.StartWriter();
        }

        public void FinishWriting()
        {
            _cacheWriter.FinishWriter();
        }

        public void WriteData()
        {
            if(tableQueues.Count == 0)
            {
                throw new Exception("Cannot start WriteData without called AddInputQueue first.");
            }

            TableNode queue = null;
            
            // With several nodes flagged IsRoot, each one that has ready rows is written;
            // otherwise only the first flagged node with ready rows is written.
            if(tableQueues.Count(iq => iq.Value.IsRoot) > 1)
            {
                foreach (KeyValuePair<string, TableNode> q in tableQueues.Where(iq => iq.Value.IsRoot))
                {
                    if (q.Value.ReadyRows.Any())
                    {
                        WriteTable(q.Value, null);
                    }
                }
            }
            else
            {
                queue = tableQueues.FirstOrDefault(iq => iq.Value.IsRoot && iq.Value.ReadyRows.Any()).Value;
                if (queue != null)
                {
                    WriteTable(queue, null);
                }
            }
        }


        /// <summary>
        /// Locks the provider so the fill, write and clear steps of one batch are not mixed with
        /// another thread's batch. Only parent == null is handled; callers here always pass null.
        /// </summary>
        internal void WriteTable(TableNode queue, DataRow parent)
        {
            lock (dataProvider)
            {
                if (queue.IsRoot)
                {
                    // A root without child relations has nothing to match, so all ready rows go
                    // out in a single batch.
                    if (queue.TableDefinition.ChildRelations.Count == 0)
                    {
                        while (queue.ReadyRows.Any())
                        {
                            dataProvider.AddRow(queue.Name, queue.ReadyRows.Dequeue());
                        }

                        _cacheWriter.Write(dataProvider);
                        dataProvider.ClearCache();
                        return;
                    }
                }

                if (queue.TableDefinition.ChildRelations.Count > 0 && parent == null)
                {
                    // Nothing is ready yet but more input may still arrive, so the method waits
                    // for a later call instead of writing.
                    if(!queue.ReadyRows.Any() && !queue.IsEof)
                    {
                        return;
                    }
                    while (queue.ReadyRows.Any())
                    {
                        // The parent is only peeked so it stays at the head if a child input is
                        // not yet complete. Children already moved into _currentChilds stay there
                        // and are written with this parent on a later call.
                        DataRow d = queue.ReadyRows.Peek();

                        bool isComplete = true;
                        List<DataRow> children;

                        foreach (DataRelation relation in queue.TableDefinition.ChildRelations.OfType<DataRelation>())
                        {
                            TableNode childTable = tableQueues[relation.ChildTable.TableName];

                            isComplete = IsRecordComplete(d, childTable, out children);
                            if (!isComplete)
                            {
                                break;
                            }
                        }
                        if (!isComplete)
                        {
                            return;
                        }

                        d = queue.ReadyRows.Dequeue();
                        // The parent joins its collected descendants, so each write holds exactly
                        // one parent row and its matched children.
                        _currentChilds[queue.Name].Add(d);

                        foreach(var kvp in _currentChilds)
                        {
                            dataProvider.AddRows(kvp.Key, kvp.Value.ToArray());
                        }

                        _cacheWriter.Write(dataProvider);

                        // Lists are cleared, not removed, because IsRecordComplete and WriteTable
                        // index _currentChilds by input name.
                        foreach (var kvp in _currentChilds)
                        {
                            kvp.Value.Clear();
                        }

                        dataProvider.ClearCache();
                    }
                }
            }
        }

        /// <summary>
        /// Walks the child queue in key order against one parent row. The children out value is
        /// always an empty list here.
        /// </summary>
        private bool IsRecordComplete(DataRow parentRow, TableNode queue, out List<DataRow> children)
        {
            children = new List<DataRow>();

            // An empty queue that is not finished may still receive this parent's children, so the
            // answer is deferred.
            if (!queue.ReadyRows.Any() && !queue.IsEof)
            {
                return false;
            }

            // Keys are built per relation in InitializeKeys, so the child side reads those of its
            // first parent relation.
            List<InputKey> keys = _relationKeys[queue.TableDefinition.ParentRelations[0].RelationName];

            while (queue.ReadyRows.Any())
            {
                DataRow child = queue.ReadyRows.Peek();
                int j = 0;

                // Example with a parent key of 5 and child keys 3, 5, 5, 7: 3 gives j > 0 and is
                // dropped, both 5s match and are collected, and 7 gives j < 0 and stays queued for
                // a later parent.
                j = KeyDifference(keys, parentRow, child);

                // A matching child that has children of its own is only taken once all of its own
                // child inputs are complete, so rows are never split from their descendants.
                if (j == 0)
                {
                    if (queue.TableDefinition.ChildRelations.Count > 0)
                    {
                        foreach (DataRelation relation in queue.TableDefinition.ChildRelations.OfType<DataRelation>())
                        {
                            TableNode childTable = tableQueues[relation.ChildTable.TableName];

                            if (!IsRecordComplete(child, childTable, out children))
                            {
                                return false;
                            }
                        }
                    }

                    DataRow d = queue.ReadyRows.Dequeue();
                    _currentChilds[queue.Name].Add(d);
                }
                else if (j < 0)
                {
                    // The child sorts after this parent, so no further children of this parent are
                    // at the head of the queue.
                    return true;
                }
                else if (j > 0)
                {
                    // The child sorts before the current parent and no later parent can match it,
                    // so it is discarded.
                    queue.ReadyRows.Dequeue();
                }
            }


            return true;
        }

        /// <summary>
        /// Returns the first nonzero key comparison, which compares the key columns in order; 0
        /// means all keys are equal.
        /// </summary>
        private static int KeyDifference(List<InputKey> keys, DataRow parentRow, DataRow child)
        {
            int j = 0;
            for (var i = 0; i < keys.Count; i++)
            {
                j += keys[i].Comparer.Compare(parentRow, child);

                if (j != 0)
                    break;
            }

            return j;
        }
    }
}
