using System;
using System.Data.Common;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

using WinGuid = System.Guid;


namespace GarbeNix.TaskFactory.Components
{
    /// <summary>
    /// The IPipelineBufferWrapper interface is a helper for scripting components (tasks) that would otherwise 
    /// be required to inherit from ScriptObjectModelBase by the very nature of wraping a PipelineBuffer
    /// 
    /// This interface is specifically designed for wrapping the TaskFactory Wrapper Pipline Buffer class from
    /// WrapperBuffer.cs and PipelineExecutionContext.cs which allows us to break the class inheretance need for 
    /// wrapping PipelineBuffers
    /// </summary>
    public interface IPipelineBufferWrapper
    {
        /// <summary>
        /// Operations on a wrapped pipeline buffer, so that scripted components can work with a
        /// buffer without inheriting a base class.
        /// </summary>
        void AddRow();
        void AddBlobData(int columnIndex, Byte[] data);
        void AddBlobData(int columnIndex, byte[] data, int count);
        bool NextRow();
        void SetNull(int columnIndex);
        void SetEndOfRowset();
        void DirectRow(int outputId);
        void RemoveRow();
        void SetErrorInfo(int outputId, int errorCode, int columnId);
        bool IsNull(int columnIndex);
        BufferColumn GetColumnInfo(int columnIndex);
        object this[int columnIndex] { get; set; }
        string GetString(int index);
        void DirectErrorRow(int outputId, int errorCode, int errorColumn);
    }
}
