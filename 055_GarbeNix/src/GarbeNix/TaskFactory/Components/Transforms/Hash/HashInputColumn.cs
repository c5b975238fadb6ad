/*
 * Carries what the hash transform needs to know about one input column: its lineage ID, its
 * position in the pipeline buffer, its SSIS data type and its length.
 */
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components.Transforms.Hash
{
    /// <summary>
    /// A mutable holder with no validation. Equals is not overridden, so two instances with
    /// identical values still count as different columns in HashOutputColumn.Add.
    /// </summary>
    public class HashInputColumn
    {
        private int _lineageId;
        private int _bufferIndex;
        private DataType _dataType;
        private int _length;

        public HashInputColumn(int lineageId, int bufferIndex, DataType dataType, int length)
        {
            LineageId = lineageId;
            BufferIndex = bufferIndex;
            DataType = dataType;
            Length = length;
        }

        public int LineageId
        {
            get { return _lineageId; }
            set { _lineageId = value; }
        }

        public int BufferIndex
        {
            get { return _bufferIndex; }
            set { _bufferIndex = value; }
        }

        public DataType DataType
        {
            get { return _dataType; }
            set { _dataType = value; }
        }

        public int Length
        {
            get { return _length; }
            set { _length = value; }
        }
    }
}
