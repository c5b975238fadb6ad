using System;
using System.Data.Common;

using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

using WinGuid = System.Guid;
using SSISRun = Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.Components
{
    /// <summary>
    /// Extends the PipelineComponent class to include some methods
    /// </summary>
    public interface IExtendedPipelineComponent
    {
        /// <summary>
        /// The connection
        /// </summary>
        DbConnection Connection { get; }

        /// <summary>
        /// The transaction
        /// </summary>
        DbTransaction Transaction { get; }

        /// <summary>
        /// A value indicating whether [using external transaction]
        /// </summary>
        bool UsingExternalTransaction { get; }

        /// <summary>
        /// The temp table name
        /// </summary>
        string TempTableName { get; }

        /// <summary>
        /// The batch size
        /// </summary>
        int BatchSize { get; }

        /// <summary>
        /// Component the fire information
        /// </summary>
        /// <param name="informationCode">The information code</param>
        /// <param name="subComponent">The sub component</param>
        /// <param name="description">The description</param>
        /// <param name="helpFile">The help file</param>
        /// <param name="helpContext">The help context</param>
        /// <param name="fireAgain">A value indicating whether [fire again]</param>
        void ComponentFireInformation(int informationCode,
                                      string subComponent,
                                      string description,
                                      string helpFile,
                                      int helpContext,
                                      ref bool fireAgain);

        /// <summary>
        /// Buffer type to data record type
        /// </summary>
        /// <param name="type">The type</param>
        /// <returns>The system type</returns>
        Type BufferTypeToDataRecordType(DataType type);

        /// <summary>
        /// Convert buffer data type to fit managed
        /// </summary>
        /// <param name="dt">The data type</param>
        /// <param name="isLong">A value indicating whether [is long]</param>
        /// <returns>The data type</returns>
        DataType ConvertBufferDataTypeToFitManaged(DataType dt, ref bool isLong);
    }
}
