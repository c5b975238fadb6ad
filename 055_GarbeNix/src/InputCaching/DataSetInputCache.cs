/*
 * Holds the rows of several related input tables in a DataSet and walks them as nested cursors,
 * with one current row per table. The constructor starts every table before its first row and
 * builds a tree of table names from the DataSet's relations. MoveNext advances one table within
 * the rows under its parent's current row and resets every table below it in the tree, so those
 * tables restart under the new row. GetData then reads a column of a table's current row. AddRows
 * and ClearCache lock a shared object; MoveNext and GetData do not.
 */
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Graphs;
using GarbeNix.TaskFactory.Components;
using GarbeNix.TaskFactory.Components.CacheWriters;
using Microsoft.SqlServer.Dts.Pipeline;
using System;
using System.Collections.Generic;
using System.Data;

namespace InputCaching
{
    internal class DataSetInputCache : IInputCacheDataProvider
    {
        readonly DataSet dataSet;
        /// <summary>
        /// Index into each table's cached row array; -1 means before the first row, so the first
        /// MoveNext lands on index 0.
        /// </summary>
        readonly Dictionary<string, int> rowPositions;
        readonly TreeNode<string> tableTree;
        readonly IDictionary<string, DataRow> rowsByTable;
        /// <summary>
        /// Row arrays chosen per table by MoveNext; an entry stays until ClearCache or an advance
        /// of an ancestor table removes it.
        /// </summary>
        readonly Dictionary<string, DataRow[]> childRowsCache = new Dictionary<string, DataRow[]>();
        readonly object syncLock = new object();

        public DataSetInputCache(DataSet cache)
        {
            if (cache == null)
            {
                throw new ArgumentNullException("cache");
            }

            this.dataSet = cache;
            rowPositions = new Dictionary<string, int>(this.dataSet.Tables.Count);
            rowsByTable = new Dictionary<string, DataRow>();

            foreach (DataTable input in this.dataSet.Tables)
            {
                this.rowPositions.Add(input.TableName, -1);
                // CurrentRows returns rowsByTable, so that dictionary must exist before this loop
                // runs.
                this.CurrentRows.Add(input.TableName, null);
            }

            // Build up the relationship tree.
            if (this.dataSet.Relations.Count == 0)
            {
                // With no relations the tree holds only the first table, so MoveNext on any other
                // table resets nothing; a DataSet with no tables fails here.
                this.tableTree = new TreeNode<string>(this.dataSet.Tables[0].TableName);
            }
            else
            {
                Graph<string> graph = new Graph<string>();
                foreach (DataRelation relation in this.dataSet.Relations)
                {
                    graph.AddEdge(relation.ParentTable.TableName, relation.ChildTable.TableName);
                }

                this.tableTree = graph.CreateTree();
            }

            // Turns off unique and foreign-key checks, so AddRow can accept rows in any order,
            // e.g. a child row before its parent.
            this.dataSet.EnforceConstraints = false;
        }

        public void AddRow(string input, DataRow dr)
        {
            // Takes no lock itself; AddRows wraps the calls in the lock.
            dataSet.Tables[input].Rows.Add(dr);
        }

        public void AddRows(string input, DataRow[] rows)
        {
            if (rows == null)
            {
                throw new ArgumentNullException("rows");
            }

            lock (this.syncLock)
            {
                foreach (DataRow row in rows)
                {
                    this.AddRow(input, row);
                }
            }
        }

        public void ClearCache()
        {
            lock (this.syncLock)
            {
                foreach (DataTable t in this.dataSet.Tables)
                {
                    // Rather than clear the table, for performance reasons,
                    // we'll just remove the individual rows present. This returns
                    // the cache to the table schema state.
                    for (int i = t.Rows.Count, j = 0; j < i; j++)
                    {
                        t.Rows.RemoveAt(0);
                    }

                    CurrentRows[t.TableName] = null;
                    rowPositions[t.TableName] = -1;
                }

                // Dropping the cached arrays makes the next MoveNext select rows again from the
                // emptied tables.
                this.childRowsCache.Clear();
            }
        }

        public IDictionary<string, DataRow> CurrentRows
        {
            get
            {
                return rowsByTable;
            }
        }

        public string GetData(string sourceMapping)
        {
            string input;
            string column;
            DataSetInputCache.SplitSourceMapping(sourceMapping, out input, out column);

            // An input name that is not a table name throws KeyNotFoundException.
            var row = CurrentRows[input];
            if (row != null)
            {
                // DBNull becomes null; any other value is returned through ToString.
                return (row[column] == DBNull.Value) ? null : row[column].ToString();
            }
            return null;
        }

        internal static void SplitSourceMapping(string sourceMapping, out string input, out string column)
        {
            // The mapping needs at least one dot. Because it splits at the first dot,
            // "Orders.Customer.Name" gives input "Orders" and column "Customer.Name".
            if (sourceMapping.Split(new char[] { '.' }).Length < 2)
            {
                throw new ArgumentException("The sourceMapping value is not in the correct format. It should be formatted as InputName.ColumnName", "sourceMapping");
            }

            int idx = sourceMapping.IndexOf('.');
            input = sourceMapping.Substring(0, idx);
            column = sourceMapping.Substring(idx + 1);
        }

        public bool MoveNext(string input)
        {
            if (string.IsNullOrEmpty(input))
            {
                throw new ArgumentException("The input must be provided.", "input");
            }

            DataTable table = dataSet.Tables[input];
            DataRow[] rows;
            if (!this.childRowsCache.TryGetValue(input, out rows))
            {
                if (table.ParentRelations.Count > 0)
                {
                    // Only the first parent relation is used, and the parent table must already
                    // have a current row from an earlier MoveNext.
                    DataRelation relation = table.ParentRelations[0];
                    DataTable parentTable = relation.ParentTable;
                    var currentParentColumnRow = CurrentRows[parentTable.TableName];
                    if (currentParentColumnRow == null)
                        throw new DataException(string.Format("Could not retrieve row from parent ('{0}') input. This usually occurs when a parent child relationship is defined in the 'Define Input Relationships' page without any parent columns are mapped in the 'Map Elements' page.", parentTable.TableName));

                    rows = currentParentColumnRow.GetChildRows(relation);
                }
                else
                {
                    // A table with no parent walks all of its rows.
                    rows = table.Select();
                }
                this.childRowsCache.Add(input, rows);
            }

            // Once past the end the position keeps growing, so later calls keep returning false
            // until the table is reset.
            rowPositions[input]++;

            if (rowPositions[input] >= rows.Length)
            {
                return false;
            }

            // Breadth-first walk down the tree from this table, clearing each descendant's
            // position, cached rows and current row so that the next MoveNext on it reselects
            // children of the new row.
            Queue<string> q = new Queue<string>();
            q.Enqueue(input);

            while (q.Count > 0)
            {
                string inputName = q.Dequeue();
                var node = this.tableTree.Find(inputName);

                if (node != null)
                {
                    foreach (var child in node)
                    {
                        q.Enqueue(child.Value);
                        rowPositions[child.Value] = -1;
                        childRowsCache.Remove(child.Value);
                        CurrentRows[child.Value] = null;
                    }
                }
            }

            // For example, the first call on a table with two child rows moves the position from
            // -1 to 0 and makes rows[0] current; the third call returns false.
            CurrentRows[input] = rows[rowPositions[input]];
            return true;
        }

        public PipelineBuffer Buffer { get; set; }

        public IPipelineBufferWrapper BufferWrapper { get; set; }

        public System.Data.DataSet GetBufferCache()
        {
            return dataSet;
        }


        public DataTable GetInputCacheTable(string name)
        {
            // Returns null rather than throwing for an unknown name.
            if (!dataSet.Tables.Contains(name)) return null;
            return dataSet.Tables[name];
        }

    }
}
