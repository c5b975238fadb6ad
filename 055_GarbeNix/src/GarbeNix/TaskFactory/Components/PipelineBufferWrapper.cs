/*
 * Forwards each member of IPipelineBufferWrapper straight to the PipelineBuffer given to the
 * constructor, adding no logic of its own. Deriving from MarshalByRefObject means a caller in
 * another application domain works on this one instance through a proxy rather than on a copy.
 * Every row, blob, null and routing call therefore lands on the live buffer.
 */
using Microsoft.SqlServer.Dts.Pipeline;
using System;

namespace GarbeNix.TaskFactory.Components
{
    /// <summary>
    /// PipelineBuffer wrapper required by WebAPI authoring
    /// to access PipelineBuffer APIs when outside the data flow run-time. 
    /// </summary>
    public class PipelineBufferWrapper : MarshalByRefObject, IPipelineBufferWrapper
    {
        /// <summary>
        /// Fixed at construction. Each member calls through it without a null check, so a null
        /// buffer surfaces as a NullReferenceException on first use.
        /// </summary>
        private readonly PipelineBuffer m_PipelineBuffer;

        public PipelineBufferWrapper(PipelineBuffer buffer)
        {
            m_PipelineBuffer = buffer;
        }

        public void AddRow()
        {
            m_PipelineBuffer.AddRow();
        }

        /// <summary>
        /// Reads or writes the column at columnIndex in the buffer's current row as a boxed object.
        /// </summary>
        public object this[int columnIndex]
        {
            get
            {
                return m_PipelineBuffer[columnIndex];
            }
            set
            {
                m_PipelineBuffer[columnIndex] = value;
            }
        }

        public void AddBlobData(int columnIndex, byte[] data)
        {
            m_PipelineBuffer.AddBlobData(columnIndex, data);
        }

        public uint GetBlobLength(int columnIndex)
        {
            return m_PipelineBuffer.GetBlobLength(columnIndex);
        }


        /// <summary>
        /// offset and count pass unchanged to PipelineBuffer.GetBlobData, so this reads a slice of
        /// a blob column rather than the whole value.
        /// </summary>
        public byte[] GetBlobData(int columnIndex, int offset, int count)
        {
            return m_PipelineBuffer.GetBlobData(columnIndex, offset, count);
        }

        public void AddBlobData(int columnIndex, byte[] data, int count)
        {
            m_PipelineBuffer.AddBlobData(columnIndex, data, count);
        }

        public BufferColumn GetColumnInfo(int columnIndex)
        {
            return m_PipelineBuffer.GetColumnInfo(columnIndex);
        }

        public bool NextRow()
        {
            return m_PipelineBuffer.NextRow();
        }

        public void SetNull(int columnIndex)
        {
           m_PipelineBuffer.SetNull(columnIndex);
        }

        public void SetEndOfRowset()
        {
          m_PipelineBuffer.SetEndOfRowset();
        }

        /// <summary>
        /// Sends the current row to the output whose ID is given; a row not directed anywhere does
        /// not reach any output.
        /// </summary>
        public void DirectRow(int outputId)
        {
          m_PipelineBuffer.DirectRow(outputId);
        }

        public void RemoveRow()
        {
          m_PipelineBuffer.RemoveRow();
        }

        public void SetErrorInfo(int outputId, int errorCode, int columnId)
        {
            m_PipelineBuffer.SetErrorInfo(outputId, errorCode, columnId);
        }

        public bool IsNull(int columnIndex)
        {
            return m_PipelineBuffer.IsNull(columnIndex);
        }

        public string GetString(int index)
        {
            return m_PipelineBuffer.GetString(index);
        }

        public void DirectErrorRow(int outputId, int errorCode, int errorColumn)
        {
            this.m_PipelineBuffer.DirectErrorRow(outputId, errorCode, errorColumn);
        }
    }
}
