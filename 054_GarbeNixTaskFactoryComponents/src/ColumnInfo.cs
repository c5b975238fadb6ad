/*
 * Records one input column as PreExecute finds it: IDs, name, data type, its position in the
 * pipeline buffer and a copy of its custom properties, marked Serializable.
 */
using System;
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components
{
    [Serializable]
    public class ColumnInfo
    {
        public ColumnInfo(int id, string name, int bufferIndex, DataType dataType,int lineageId)
        {
            Id = id;
            Name = name;
            BufferIndex = bufferIndex;
            CustomProperties = new Dictionary<string, object>();
            DataType = dataType;
            LineageId = lineageId;

        }



        public int Id { get; private set; }
        public string Name { get; private set; }
        /// <summary>
        /// Position of the column inside the input buffer, found by LineageId, not its ordinal in
        /// the input.
        /// </summary>
        public int BufferIndex { get; private set; }
        public DataType DataType { get; private set; }
        public IDictionary<string, object> CustomProperties { get; private set; } 
        public int LineageId { get; private set; }
        public int SortKeyPosition { get; set; }

    }
}
