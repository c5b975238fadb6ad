/*
 * Wraps one DataTable with three row queues: RowsQueue, PendingRows (backed by the staging queue)
 * and ReadyRows (backed by the ready-to-send queue). Name is copied from TableName at
 * construction; callers set Keys, IsLeafLevel and IsEof.
 */
using System.Collections.Generic;
using System.Data;
using GarbeNix.TaskFactory.Components.ColumnComparers;

namespace GarbeNix.TaskFactory.Components.QueueWrappers
{
    internal class TableNode
    {
        private readonly ConcurrentQueueWrapper<DataRow> _rowsQueue = new ConcurrentQueueWrapper<DataRow>();

        public ConcurrentQueueWrapper<DataRow> PendingRows { get { return _stagingQueue; } }
        
    
        public ConcurrentQueueWrapper<DataRow> RowsQueue { get { return _rowsQueue; } }
        public string Name { get; private set; }
        public ConcurrentQueueWrapper<DataRow> ReadyRows { get { return _readyToSendQueue; } }
        public DataTable TableDefinition { get; private set; }
        public List<InputKey> Keys { get; set; }
        public bool IsLeafLevel { get; set; }
        public bool IsEof  { get; set; }

        public TableNode(DataTable tableDefintion)
        {
            TableDefinition = tableDefintion;
            Name = tableDefintion.TableName;
        }
        /// <summary>
        /// Computed on each read: a table with no parent relations is a root.
        /// </summary>
        public bool IsRoot { get { return TableDefinition.ParentRelations.Count == 0; } }

        readonly ConcurrentQueueWrapper<DataRow> _readyToSendQueue = new ConcurrentQueueWrapper<DataRow>();
        private readonly ConcurrentQueueWrapper<DataRow> _stagingQueue = new ConcurrentQueueWrapper<DataRow>();
        
    }
}
