/*
 * Holds cached input tables in a DataSet and walks them with one cursor per table, following the
 * DataSet's parent/child relations. The constructor gives every table a pointer of -1 and a null
 * current row, and builds a tree of table names from the relations. MoveNext advances one table's
 * cursor; a table with a parent relation takes its rows from the parent's current row, so the
 * parent must be moved first. Moving a table resets the tables below it in the tree so they
 * restart under the new row. GetData reads a column of a current row through an "Input.Column"
 * mapping, and ClearCache empties the tables and resets all cursor state.
 */
namespace GarbeNix.TaskFactory.Components.CacheWriters
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using GarbeNix.Common.Collections.Generic;
    using Microsoft.SqlServer.Dts.Pipeline;

    /// <summary>
    /// An implementation of the <see cref="IInputCacheDataProvider"/> interface.
    /// </summary>
    internal class InputCacheDataProvider : IInputCacheDataProvider
    {
        /// <summary>
        /// Dataset containing our cache data
        /// </summary>
        internal readonly DataSet _bufferCache;

        /// <summary>
        /// Our dictionary keeping track of what's the lastly consumed row
        /// </summary>
        internal readonly Dictionary<string, int> _rowPointer;

        /// <summary>
        /// Input hierarchy follows.
        /// </summary>
        internal readonly TreeNode<string> _dataHierarchy;
        /// <summary>
        /// Current row per table name; null before that table's first successful MoveNext or after
        /// a reset.
        /// </summary>
        internal readonly IDictionary<string, DataRow> _currentRow;
        /// <summary>
        /// Row array fetched for a table in its current pass; it is removed when an ancestor moves,
        /// so the next MoveNext fetches the child rows again.
        /// </summary>
        internal readonly Dictionary<string, DataRow[]> _rowData = new Dictionary<string, DataRow[]>();
        /// <summary>
        /// Taken by AddRows and ClearCache.
        /// </summary>
        internal readonly object _syncLock = new object();

        /// <summary>
        /// Initializes a new instance of the <see cref="InputCacheDataProvider"/> class.
        /// </summary>
        /// <param name="cache">
        /// A <see cref="DataSet"/> containing the data to process.
        /// </param>
        public InputCacheDataProvider(DataSet cache)
        {
            if (cache == null)
            {
                throw new ArgumentNullException("cache");
            }

            _bufferCache = cache;
            // -1 means "before the first row", so the first MoveNext raises it to 0.
            _rowPointer = new Dictionary<string, int>(_bufferCache.Tables.Count);
            _currentRow = new Dictionary<string, DataRow>();
            foreach (DataTable dTable in _bufferCache.Tables)
            {
                _rowPointer.Add(dTable.TableName, -1);
                CurrentRow.Add(dTable.TableName, null);
            }

            // Without relations only the first table becomes the tree root, and no other table is
            // in the tree.
            if (_bufferCache.Relations.Count == 0)
            {
                _dataHierarchy = new TreeNode<string>(_bufferCache.Tables[0].TableName);
            }
            else
            {
                var graph = new GarbeNix.Common.Graphs.Graph<string>();
                foreach (DataRelation dRelation in _bufferCache.Relations)
                {
                    // Each relation becomes an edge from parent table name to child table name.
                    graph.AddEdge(dRelation.ParentTable.TableName, dRelation.ChildTable.TableName);
                }
                _dataHierarchy = graph.CreateTree();
            }

            // allow for out of order inserts to parent/child tables
            _bufferCache.EnforceConstraints = false;
        }

        public void AddRow(string input, DataRow dr)
        {
            _bufferCache.Tables[input].Rows.Add(dr);
        }

        public void AddRows(string input, DataRow[] rows)
        {
            if (rows == null)
            {
                throw new ArgumentNullException("rows");
            }

            // The whole batch is added while holding the lock.
            lock (_syncLock)
            {
                foreach (DataRow dr in rows)
                {
                    AddRow(input, dr);
                }
            }
        }

        public void ClearCache()
        {
            lock (_syncLock)
            {
                foreach (DataTable t in _bufferCache.Tables)
                {
                    // j holds the starting count, so removing index 0 that many times empties the
                    // table even as Rows.Count shrinks.
                    for (int i = 0, j = t.Rows.Count; i < j; i++)
                    {
                        t.Rows.RemoveAt(0);
                    }
                    CurrentRow[t.TableName] = null;
                    _rowPointer[t.TableName] = -1;
                }

                // Cached row arrays are dropped so the next MoveNext selects again.
                _rowData.Clear();
            }
        }

        public IDictionary<string, DataRow> CurrentRow
        {
            get
            {
                return _currentRow;
            }
        }

        public string GetData(string sourceMapping)
        {
            string inputName;
            string inputColumnName;
            ParseSourceMapping(sourceMapping, out inputName, out inputColumnName);

            var dr = CurrentRow[inputName];
            if (dr != null)
            {
                // DBNull becomes null; any other value is returned through ToString.
                return dr[inputColumnName] == DBNull.Value ? null : dr[inputColumnName].ToString();
            }
            return null;
        }

        /// <summary>
        /// Splits at the first dot only: "Orders.Customer.Name" gives input "Orders" and column
        /// "Customer.Name"; a mapping with no dot throws.
        /// </summary>
        internal static void ParseSourceMapping(string sourceMapping, out string input, out string column)
        {
            if (sourceMapping.Split('.').Length < 2)
            {
                throw new ArgumentException("The sourceMapping value is not in the correct format. It should be formatted as InputName.ColumnName", "sourceMapping");
            }

            var index = sourceMapping.IndexOf('.');
            input = sourceMapping.Substring(0, index);
            column = sourceMapping.Substring(index + 1);
        }

        public bool MoveNext(string input)
        {
            if (string.IsNullOrEmpty(input))
            {
                throw new ArgumentException("The input must be provided.", "input");
            }

            var dInput = _bufferCache.Tables[input];
            DataRow[] rows;
            // Rows are fetched once per pass and reused by later calls until reset.
            if (_rowData.TryGetValue(input, out rows) == false)
            {
                if (dInput.ParentRelations.Count > 0)
                {
                    // Only the first parent relation decides which rows this table sees.
                    var dRelation = dInput.ParentRelations[0];
                    var parent = dRelation.ParentTable;
                    if (CurrentRow[parent.TableName] == null)
                    {
                        throw new DataException(string.Format("Could not retrieve row from parent ('{0}') input. This usually occurs when a parent child relationship is defined in the 'Define Input Relationships' page without any parent columns are mapped in the 'Map Elements' page.", parent.TableName));
                    }

                    // Child rows of the parent's current row, so this table's rows depend on where
                    // the parent cursor stands.
                    rows = CurrentRow[parent.TableName].GetChildRows(dRelation);
                }
                else
                {
                    rows = dInput.Select();
                }

                _rowData.Add(input, rows);
            }

            // With 3 rows, calls return true at pointers 0, 1 and 2, then false at 3; the pointer
            // keeps rising on later calls until a reset.
            _rowPointer[input]++;

            if (_rowPointer[input] >= rows.Length)
            {
                return false;
            }

            // Resets each table found below this input in the tree, breadth-first, before the new
            // current row is set.
            var inputsToRefresh = new Queue<string>();
            inputsToRefresh.Enqueue(input);
            while(inputsToRefresh.Count > 0)
            {
                var inputToRefresh = inputsToRefresh.Dequeue();
                var node = _dataHierarchy.Find(inputToRefresh);
                if(node != null)
                {
                    foreach (var treeNode in node)
                    {
                        inputsToRefresh.Enqueue(treeNode.Value);
                        _rowPointer[treeNode.Value] = -1;
                        _rowData.Remove(treeNode.Value);
                        CurrentRow[treeNode.Value] = null;
                    }
                }
            }

            CurrentRow[input] = rows[_rowPointer[input]];
            return true;
        }

        public PipelineBuffer Buffer { get; set; }

        public IPipelineBufferWrapper BufferWrapper { get; set; }

        public DataSet GetBufferCache()
        {
            return _bufferCache;
        }

        public DataTable GetInputCacheTable(string name)
        {
            // An unknown name returns null rather than throwing.
            if (!_bufferCache.Tables.Contains(name))
            {
                return null;
            }

            return _bufferCache.Tables[name];
        }


    }
}
