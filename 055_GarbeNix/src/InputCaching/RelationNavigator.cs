/*
 * Walks the rows of a DataSet one table at a time, following its DataRelations so that a child
 * table yields only the rows belonging to its parent's current row. The constructor turns each
 * relation into a parent-to-child edge and builds a tree of table names from them. AdvanceRow
 * moves one table forward and resets every table below it in that tree. CurrentRow holds the row
 * each table sits on, and GetMappedValue reads "Table.Column" values from it. A child can only be
 * advanced after its parent has a current row.
 */
using System;
using System.Data;
using System.Collections.Generic;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Graphs;
using System.Globalization;

namespace InputCaching
{
    class RelationNavigator
    {
        public RelationNavigator(DataSet dataSet)
        {
            m_DataSet = dataSet;
            m_Remaining = new Dictionary<string, int>(m_DataSet.Tables.Count);
            CurrentRow = new Dictionary<string, DataRow>();

            foreach (DataTable table in m_DataSet.Tables)
            {
                // Each table starts at position -1, before its first row, with no current row.
                // AdvanceRow pre-increments, so its first call lands on index 0.
                m_Remaining.Add(table.TableName, -1);
                CurrentRow.Add(table.TableName, null);
            }

            if (m_DataSet.Relations.Count == 0)
            {
                // With no relations, the tree holds only the first table's name.
                m_Structure = new TreeNode<string>(m_DataSet.Tables[0].TableName);
            }
            else
            {
                Graph<string> graph = new Graph<string>();
                foreach (DataRelation relation in m_DataSet.Relations)
                {
                    graph.AddEdge(relation.ParentTable.TableName, relation.ChildTable.TableName);
                }
                m_Structure = graph.CreateTree();
            }
        }

        public IDictionary<string,DataRow> CurrentRow { get; private set; }

        public string GetMappedValue(string sourceMapping)
        {
            //Expected format: Tablename.Columname
            string name;
            string columnName;

            SplitSourceMapping(sourceMapping, out name, out columnName);

            // Returns null both for a table with no current row yet and for a DBNull cell; any
            // other value comes back through ToString().
            DataRow currentRow = CurrentRow[name];

            if (currentRow != null)
            {
                if (currentRow[columnName] != DBNull.Value)
                {
                    return currentRow[columnName].ToString();
                }
                else
                {
                    return null;
                }
            }
            else
            {
                return null;
            }
        }

        public static void SplitSourceMapping(string sourceMapping, 
            out string tableName, 
            out string columnName)
        {
            // The split only checks that a dot exists. The real split is at the first dot, so
            // "Orders.Ship.City" gives table "Orders" and column "Ship.City".
            string[] x = sourceMapping.Split(new char[] { '.' });
            if (x.Length < 2)
            {
                throw new ArgumentException("The sourceMapping value is not in the correct " +
                    "format. It should be formatted as InputName.ColumnName", "sourceMapping");
            }

            int separatorPosition = sourceMapping.IndexOf('.');
            tableName = sourceMapping.Substring(0, separatorPosition);
            columnName = sourceMapping.Substring(separatorPosition + 1);
        }

        public bool AdvanceRow(string name)
        {
            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentException("The input must be provided.", "input");
            }

            DataTable table = m_DataSet.Tables[name];
            DataRow[] childRows;
            // Rows are fetched once per parent row and cached. A child table takes the child rows
            // of its first parent relation under the parent's current row; a table without parent
            // relations takes all rows through Select().
            if (!m_RowsCache.TryGetValue(name, out childRows))
            {
                if (table.ParentRelations.Count > 0)
                {
                    DataRelation relation = table.ParentRelations[0];
                    DataTable parentTable = relation.ParentTable;
                    if (CurrentRow[parentTable.TableName] == null)
                    {
                        throw new DataException(string.Format(CultureInfo.InvariantCulture,
                            "Could not retrieve row from parent ('{0}') input. This usually occurs when a parent child relationship "
                            + "is defined in the 'Define Input Relationships' page without any parent columns are mapped in the 'Map Elements' page.", parentTable.TableName));
                    }
                    childRows = CurrentRow[parentTable.TableName].GetChildRows(relation);
                }
                else
                {
                    childRows = table.Select();
                }
                m_RowsCache.Add(name, childRows);
            }

            // Once the pre-incremented position passes the last cached row, the table reports
            // exhaustion until a parent advance resets it to -1. Example: with two rows, calls
            // move to 0 and 1, and the third call reaches 2 and returns false.
            if (++m_Remaining[name] >= childRows.Length)
            {
                //This table is exausted
                return false;
            }

            // Breadth-first over the tree below this table. Each node found is enqueued and reset
            // to -1, with its cached rows and current row cleared, so its next AdvanceRow
            // refetches rows under the new parent row.
            var nodeQueue = new Queue<string>();
            nodeQueue.Enqueue(name);

            while (nodeQueue.Count > 0)
            {
                string x = nodeQueue.Dequeue();
                TreeNode<string> node = m_Structure.Find(x);

                if (node != null)
                {
                    //reset counter
                    foreach (TreeNode<string> n in node)
                    {
                        nodeQueue.Enqueue(n.Value);
                        m_Remaining[n.Value] = -1;
                        m_RowsCache.Remove(n.Value);
                        CurrentRow[n.Value] = null;
                    }
                }
            }

            // Set after the reset loop, which clears only the nodes beneath this table and never
            // this table itself.
            CurrentRow[name] = childRows[m_Remaining[name]];
            return true;
        }

        readonly DataSet m_DataSet;
        /// <summary>
        /// Index of each table into its cached row array; -1 means before the first row.
        /// </summary>
        readonly Dictionary<string, int> m_Remaining;
        readonly TreeNode<string> m_Structure;
        /// <summary>
        /// Rows of each table for its parent's current row. AdvanceRow fills entries lazily and
        /// drops them when an ancestor advances.
        /// </summary>
        readonly Dictionary<string, DataRow[]> m_RowsCache = new Dictionary<string, DataRow[]>();
    }
}
