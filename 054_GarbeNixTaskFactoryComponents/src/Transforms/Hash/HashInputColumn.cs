/*
 * Carries what ProcessBuffer needs for one hashed input column: its lineage ID, its position in
 * the pipeline buffer, its SSIS data type, and the declared length that serves as the padding
 * width.
 */
namespace GarbeNix.TaskFactory.Components.Transforms.Hash
{
    using Microsoft.SqlServer.Dts.Runtime.Wrapper;

    public class HashInputColumn
    {
        public int LineageId { get; set; }
        public int BufferIndex { get; set; }
        public DataType DataType { get; set; }
        public int Length { get; set; }

       
        public HashInputColumn(int lineageId, int bufferIndex, DataType dataType, int length)
        {
            LineageId = lineageId;
            BufferIndex = bufferIndex;
            DataType = dataType;
            Length = length;
        }
    }
}
