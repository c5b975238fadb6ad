/*
 * Buffers rows of several related DataTables in per-table queues and streams them into a data
 * provider that a cache writer flushes, with each parent row followed by its matching child rows.
 * Producers call AddRows per table. It holds consecutive rows with equal key values in a pending
 * queue and releases that group to the ready queue when the key changes. CloseInput releases the
 * rest and marks the end of input. WriteData starts the writer and walks the root nodes with
 * WriteQueue, which recurses through child relations and matches child rows to each parent row
 * with key comparers built from the DataSet's relations, polling every 100 ms while a queue is
 * empty but still open. Each parent table stores one key list covering all its child relations,
 * and GetRelationKeys slices out the part for one relation.
 */
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using GarbeNix.TaskFactory.Components.CacheWriters;
using GarbeNix.TaskFactory.Components.ColumnComparers;
using GarbeNix.TaskFactory.Components.QueueWrappers;
using System;

namespace InputCaching
{
    /// <summary>
    /// Producers and the consumer share the per-table queue state in QueueMap and LastRows; only
    /// WaitForNewData takes eofLock.
    /// </summary>
    internal class InputQueueCache
    {
        /// <summary>
        /// Started once at the beginning of WriteData, given the provider on each flush, and
        /// finished at the end of WriteData.
        /// </summary>
        private readonly IInputCacheWriter _inputCacheWriter;
        /// <summary>
        /// Per table name: the TableNode with its pending and ready row queues, join keys, and
        /// leaf, root and end-of-input flags.
        /// </summary>
        internal readonly Dictionary<string, TableNode> QueueMap;
        /// <summary>
        /// The last row AddRows enqueued for each table, null until the first one arrives; a key
        /// change against this row closes the current group.
        /// </summary>
        internal readonly Dictionary<string, DataRow> LastRows;

        /// <summary>
        /// Supplies the table definitions and collects written rows through AddRow until ClearCache
        /// is called.
        /// </summary>
        internal IInputCacheDataProvider DataProvider;

        /// <summary>
        /// Guards the empty-and-not-finished check in WaitForNewData.
        /// </summary>
        private readonly object eofLock = new object();

        /// <summary>Initializes a new instance of the <see cref="InputQueueCache"/> class.</summary>
        /// <param name="inputCacheWriter">The input cache writer.</param>
        /// <param name="inputCacheDataProvider">The input cache data provider.</param>
        public InputQueueCache(IInputCacheWriter inputCacheWriter, IInputCacheDataProvider inputCacheDataProvider)
        {
            _inputCacheWriter = inputCacheWriter;
            QueueMap = new Dictionary<string, TableNode>();
            LastRows = new Dictionary<string, DataRow>();

            DataProvider = inputCacheDataProvider;

            // Without a provider no tables are known, so the maps stay empty and WriteData throws
            // until AddInputQueue has been called.
            if (DataProvider == null)
            {
                return;
            }

            var bufferCache = inputCacheDataProvider.GetBufferCache();

            // Each table of the buffer DataSet gets a queue under its own name, so the keys built
            // next can find nodes by TableName.
            foreach (var dataTable in bufferCache.Tables.OfType<DataTable>())
            {
                AddInputQueue(dataTable.TableName, dataTable);
            }

            //Load input keys
            SetInputDefinitionDefaults();
        }

        /// <summary>
        /// Dictionary.Add throws on a duplicate name before the table is renamed, so existing state
        /// stays as it was. The table takes the cache name so that later lookups through TableName
        /// reach this entry.
        /// </summary>
        internal void AddInputQueue(string cacheTable, DataTable tableDefinition)
        {
            QueueMap.Add(cacheTable, new TableNode(tableDefinition));
            tableDefinition.TableName = cacheTable;
            LastRows.Add(cacheTable, null);
        }

        /// <summary>
        /// Marks tables without child relations as leaves and gives every other table one InputKey
        /// per parent/child column pair across all its child relations, in relation order. Example:
        /// relations R1 on two columns and R2 on one give keys [R1 col 0, R1 col 1, R2 col 0], with
        /// QueueKeyIndex starting again at 0 for R2.
        /// </summary>
        private void SetInputDefinitionDefaults()
        {
            foreach (var dataTable in DataProvider.GetBufferCache().Tables.OfType<DataTable>())
            {
                // Find child nodes
                if (dataTable.ChildRelations.Count == 0)
                {
                    // Leaf tables keep the node's default Keys; AddRows and WriteQueue take their
                    // keys from the parent relation instead.
                    QueueMap[dataTable.TableName].IsLeafLevel = true;
                    continue;
                }

                var keys = new List<InputKey>();
                foreach (var relation in dataTable.ChildRelations.Cast<DataRelation>())
                {
                    for (var i = 0; i < relation.ParentColumns.Count(); i++)
                    {
                        var parentColumn = relation.ParentColumns[i];
                        var childColumn = relation.ChildColumns[i];
                        keys.Add(
                            new InputKey
                                {
                                    QueueKeyIndex = i,
                                    ChildColumnIndex = childColumn.Ordinal,
                                    ColumnIndex = parentColumn.Ordinal,
                                    Comparer = ColumnComparerFactory.CreateComparer(parentColumn.DataType.Name, childColumn.DataType.Name,
                                                                                    parentColumn.Ordinal,
                                                                                    childColumn.Ordinal)
                                });
                        QueueMap[dataTable.TableName].IsLeafLevel = false;
                    }
                }
                QueueMap[dataTable.TableName].Keys = keys;
            }
        }

        /// <summary>
        /// Returns null for an unknown table rather than throwing; GetPendingRows and GetKeys do
        /// the same.
        /// </summary>
        internal ConcurrentQueueWrapper<DataRow> GetReadyRows(string cacheTable)
        {
            var definition = QueueMap.ContainsKey(cacheTable) ? QueueMap[cacheTable] : null;
            return definition == null ? null : definition.ReadyRows;
        }

        internal ConcurrentQueueWrapper<DataRow> GetPendingRows(string cacheTable)
        {
            var definition = QueueMap.ContainsKey(cacheTable) ? QueueMap[cacheTable] : null;
            return definition == null ? null : definition.PendingRows;
        }

        private List<InputKey> GetKeys(string cacheTable)
        {
            var definition = QueueMap.ContainsKey(cacheTable) ? QueueMap[cacheTable] : null;
            return definition == null ? null : definition.Keys;
        }

        /// <summary>
        /// The parent table's key list holds the keys of all its child relations in turn; this
        /// returns the part that belongs to the given relation.
        /// </summary>
        private List<InputKey> GetRelationKeys(DataRelation relation)
        {
            // Example: with R1 on two columns and R2 on one, the keys for R2 skip 2 entries and
            // take 1. This relies on ChildRelations being enumerated in the same order as when
            // SetInputDefinitionDefaults built the list.
            var siblingRelations = relation.ParentTable.ChildRelations.Cast<DataRelation>();
            return GetKeys(relation.ParentTable.TableName)
                .Skip(siblingRelations.TakeWhile(r => r != relation).Sum(r => r.ParentColumns.Length))
                .Take(relation.ParentColumns.Length)
                .ToList();
        }

        /// <summary>
        /// Exposes the same dictionary as QueueMap, not a copy.
        /// </summary>
        internal Dictionary<string, TableNode> Queues
        {
            get { return QueueMap; }
        }

        /// <summary>Adds the data to a queue that will be processed later.</summary>
        /// <param name="cacheTable">The cache table.</param>
        /// <param name="data">The data.</param>
        public void AddRows(string cacheTable, List<object[]> data)
        {
            var inputCacheDef = QueueMap[cacheTable];
            var inputCacheTable = DataProvider.GetInputCacheTable(cacheTable);

            if (inputCacheDef == null)
            {
                throw new ArgumentException(string.Format(CultureInfo.InvariantCulture,
                                                         "Queue for input {0} does not exist.",
                                                         cacheTable
                                                   ));
            }

            if (inputCacheTable == null)
            {
                throw new ArgumentException(string.Format(CultureInfo.InvariantCulture,
                                                         "Datatable for input {0} does not exist.",
                                                         cacheTable
                                                   ));
            }

            // A table with no child relations has no keys of its own, so it borrows the keys of
            // its first parent relation for grouping.
            var keys = inputCacheDef.Keys;
            if (keys == null)
            {
                if (inputCacheTable.ParentRelations.Count > 0)
                {
                    keys = GetRelationKeys(inputCacheTable.ParentRelations[0]);
                }
            }

            var isLeafLevel = inputCacheDef.IsLeafLevel;
            foreach (var inputObject in data)
            {
                // NewRow only builds a row with the table's schema and does not add it to the
                // table. Values are copied by position, so each array must match the column order
                // and fit the column count.
                var row = inputCacheTable.NewRow();

                for (var i = 0; i < inputObject.Length; i++)
                {
                    row[i] = inputObject[i];
                }

                // Without keys every row forms its own group, so the previous pending row is
                // released at once. With keys, the first row never starts a new group because
                // there is nothing to compare it with.
                var isNewParent = keys == null;
                if (LastRows[inputCacheTable.TableName] != null && keys != null)
                {
                    if (isLeafLevel)
                    {
                        // A leaf table compares its own columns named by ChildColumnIndex of the
                        // borrowed parent keys, and a non-leaf table compares its key columns by
                        // ColumnIndex; Equals compares the boxed values.
                        isNewParent = keys.Any(k => !Equals(row[k.ChildColumnIndex], LastRows[inputCacheTable.TableName][k.ChildColumnIndex]));
                    }
                    else
                    {
                        isNewParent = keys.Any(k => !Equals(row[k.ColumnIndex], LastRows[inputCacheTable.TableName][k.ColumnIndex]));
                    }
                }

                // Example: key values 1, 1, 2 keep the first two rows pending, and the arrival of
                // 2 releases both of them to ReadyRows while the third row stays pending.
                if (isNewParent)
                {
                    // Move pending rows into the ready queue
                    while (inputCacheDef.PendingRows.Any())
                    {
                        inputCacheDef.ReadyRows.Enqueue(inputCacheDef.PendingRows.Dequeue());
                    }
                }

                // The row stays pending until a later row opens a new group or CloseInput runs, so
                // a group reaches ReadyRows as a whole.
                inputCacheDef.PendingRows.Enqueue(row);
                LastRows[inputCacheTable.TableName] = row;

            }
        }

        /// <summary>Marks the input as completed.</summary>
        /// <param name="cacheTable">The cache table.</param>
        public void CloseInput(string cacheTable)
        {
            // An unknown table name makes the dictionary indexer throw.
            var inputQueue = QueueMap[cacheTable];
            while (inputQueue.PendingRows.Any())
            {
                inputQueue.ReadyRows.Enqueue(inputQueue.PendingRows.Dequeue());
            }
            // Pending rows are released before IsEof is set, so a reader that sees IsEof finds the
            // final group already in ReadyRows.
            inputQueue.IsEof = true;
        }

        /// <summary>Write data from the cache to the destination output pins.</summary>
        public void WriteData()
        {
            // At least one queue must exist; with none there is nothing to wait on.
            if (QueueMap.Count == 0)
            {
                throw new Exception("Cannot start WriteData without called AddInputQueue first.");
            }
            _inputCacheWriter.StartWriter();
            // With several roots, each pass writes every root that has ready rows and repeats
            // until all roots are empty and closed; this loop polls without sleeping.
            if (QueueMap.Count(x => x.Value.IsRoot) > 1)
            {
                bool isComplete;
                do
                {
                    var inputQueues = QueueMap.Where(x => x.Value.IsRoot);
                    foreach (var inputQueue in inputQueues)
                    {
                        if (inputQueue.Value.ReadyRows.Any())
                        {
                            WriteQueue(inputQueue.Value, null);
                        }
                    }
                    isComplete = inputQueues.All(kvPair => !kvPair.Value.ReadyRows.Any() && kvPair.Value.IsEof);
                } while ( ! isComplete);
            }
            else
            {
                TableNode readyQueue = null;
                // Waits in 100 ms steps until a root has ready rows or every queue, roots and
                // children alike, is closed; if everything closes with nothing ready, no queue is
                // written.
                while ((readyQueue = QueueMap.FirstOrDefault(q => q.Value.IsRoot && q.Value.ReadyRows.Any()).Value) == null && !QueueMap.All(q => q.Value.IsEof))
                {
                    System.Threading.Thread.Sleep(100);
                }

                if (readyQueue != null)
                {
                    // One call handles this root's whole stream, because WriteQueue waits for
                    // further data itself.
                    WriteQueue(readyQueue, null);
                }
            }
            _inputCacheWriter.FinishWriter();
        }


        /// <summary>
        /// Writes one node's rows to the provider. A root without child relations is flushed row by
        /// row. A node with children and no parent row acts as the top of a hierarchy, and all its
        /// descendants are gathered before a single flush. A node reached with a parent row takes
        /// only the ready rows whose keys match that parent.
        /// </summary>
        internal void WriteQueue(TableNode inputCacheDefinition, DataRow parentKeys)
        {
            if (inputCacheDefinition.IsRoot)
            {
                // Each row is added, written and cleared on its own, and the loop ends only when
                // the queue is empty and IsEof is set; a call that starts with an empty queue
                // returns at once.
                if (inputCacheDefinition.TableDefinition.ChildRelations.Count == 0)
                {
                    // Flush out queues
                    while (inputCacheDefinition.ReadyRows.Any())
                    {
                        DataProvider.AddRow(inputCacheDefinition.Name, inputCacheDefinition.ReadyRows.Dequeue());

                        // Flush cache to output
                        _inputCacheWriter.Write(DataProvider);
                        DataProvider.ClearCache();

                        // Wait for more data
                        if (!inputCacheDefinition.ReadyRows.Any())
                        {
                            WaitForNewData(inputCacheDefinition);
                        }
                    }
                    return;
                }
            }

            // A non-root node with children also takes this branch when it is called without a
            // parent row.
            if (inputCacheDefinition.TableDefinition.ChildRelations.Count > 0 && parentKeys == null)
            {
                //Not a leaf level and has no parentKeys, so it is the root
                if ( ! inputCacheDefinition.ReadyRows.Any())
                {
                    if (!inputCacheDefinition.IsEof)
                    {
                        WaitForNewData(inputCacheDefinition);
                    }
                }

                //Move rows from the ready queue to the data provider
                while(inputCacheDefinition.ReadyRows.Any())
                {
                    var currentObj = inputCacheDefinition.ReadyRows.Dequeue();

                    DataProvider.AddRow(inputCacheDefinition.Name, currentObj);
                    foreach (var childRelation in inputCacheDefinition.TableDefinition.ChildRelations.OfType<DataRelation>())
                    {
                        var child = QueueMap[childRelation.ChildTable.TableName];
                        // Each child receives the row just added and takes its matching rows
                        // before the next parent row is read, so rows reach the provider in
                        // parent-then-children order.
                        WriteQueue(child, currentObj);
                    }

                    // Wait for more data
                    if (!inputCacheDefinition.ReadyRows.Any())
                    {
                        WaitForNewData(inputCacheDefinition);
                    }
                }

                //Flush out queues
                _inputCacheWriter.Write(DataProvider);
                DataProvider.ClearCache();
            } else {

                //This is not the root node

                if (inputCacheDefinition.TableDefinition.ParentRelations.Count > 0  && parentKeys != null)
                {
                    // Waits only when nothing is ready. Once matching has emptied the queue, the
                    // call returns without waiting again, relying on AddRows to release each key
                    // group as a whole.
                    if (!inputCacheDefinition.ReadyRows.Any())
                    {
                        if (!inputCacheDefinition.IsEof)
                        {
                            //waiting for new data
                            WaitForNewData(inputCacheDefinition);
                        }
                    }

                    // Child rows are matched with the keys of their own relation, stored on the
                    // parent table, as only tables with child relations get keys.
                    var keys = GetRelationKeys(inputCacheDefinition.TableDefinition.ParentRelations[0]);

                    //Move rows from the ready queue to the data provider
                    while (inputCacheDefinition.ReadyRows.Any())
                    {
                        // Peek leaves the row queued, so a row that belongs to a later parent
                        // stays for the next call.
                        var currentObj = inputCacheDefinition.ReadyRows.Peek();
                        var compareResult = CompareObjects(keys, parentKeys, currentObj);

                        // Zero adds the row and recurses into its children, a negative result ends
                        // the call and keeps the row, and a positive result drops it. Both inputs
                        // must therefore arrive in the comparers' key order; otherwise child rows
                        // are skipped and never matched.
                        if (compareResult == 0)
                        {
                            var readRow = inputCacheDefinition.ReadyRows.Dequeue();
                            DataProvider.AddRow(inputCacheDefinition.Name, currentObj);
                            // A row whose table has no child relations needs no recursion, so the
                            // loop moves on to the next ready row.
                            if (inputCacheDefinition.TableDefinition.ChildRelations.Count <= 0) continue;

                            foreach (var childRelation in inputCacheDefinition.TableDefinition.ChildRelations.OfType<DataRelation>())
                            {
                                var child = QueueMap[childRelation.ChildTable.TableName];
                                // A child is visited while it has ready rows or its input is
                                // still open; in the second case the call waits for its rows.
                                if (child.ReadyRows.Any() || !child.IsEof)
                                {
                                    WriteQueue(child, readRow);
                                }
                            }
                        } else if (compareResult < 0)
                        {
                            //current row belongs to a later parent, we are done
                            return;
                        } else if (compareResult > 0)
                        {
                            //does not match any parent data, move onto the next row
                            inputCacheDefinition.ReadyRows.Dequeue();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Polls every 100 ms and returns once the node has a ready row or its input is closed; it
        /// has no timeout.
        /// </summary>
        private void WaitForNewData(TableNode inputCacheDefinition)
        {
            while (true)
            {
                bool shouldWait = false;
                lock (eofLock)
                {
                    shouldWait = (!inputCacheDefinition.ReadyRows.Any() && !inputCacheDefinition.IsEof);
                }

                if (!shouldWait)
                {
                    break;
                }
                System.Threading.Thread.Sleep(100);
            }
        }
        /// <summary>
        /// Returns the first non-zero result of the keys' comparers; zero is taken as a match
        /// and the sign decides between waiting and skipping.
        /// </summary>
        private static int CompareObjects(List<InputKey> keys, DataRow obj1, DataRow obj2)
        {
            // Example: if the first comparer returns 0 and the second returns -1, the result is
            // -1. An empty key list returns 0, so every row matches.
            var compare = 0;
            for (var i = 0; i < keys.Count; i++)
            {
                compare = keys[i].Comparer.Compare(obj1, obj2);
                if (compare != 0) return compare;
            }

            return compare;
        }
    }
}
