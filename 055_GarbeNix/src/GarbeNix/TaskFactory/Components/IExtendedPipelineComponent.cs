using System;
using System.Data.Common;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components
{
    /// <summary>
    /// Extended Designtime and Runtime component methods
    /// </summary>
    public interface IExtendedPipelineComponent
    {
        /// <summary>
        /// Connection
        /// </summary>
        DbConnection Connection { get; }

        /// <summary>
        /// Transaction
        /// </summary>
        DbTransaction Transaction { get; }

        /// <summary>
        /// If the connection manager is using an external transaction
        /// </summary>
        bool UsingExternalTransaction { get; }

        /// <summary>
        /// Name of the temp table
        /// </summary>
        string TempTableName { get; }

        /// <summary>
        /// Batch size of the component
        /// </summary>
        int BatchSize { get; }

        /// <summary>
        /// Used to fire information on the component
        /// </summary>
        /// <param name="informationCode"></param>
        /// <param name="subComponent"></param>
        /// <param name="description"></param>
        /// <param name="helpFile"></param>
        /// <param name="helpContext"></param>
        /// <param name="fireAgain"></param>
        void ComponentFireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool fireAgain);

        /// <summary>
        /// Maps a pipeline buffer type to a .net datarecord type
        /// </summary>
        /// <param name="type"></param>
        /// <returns></returns>
        Type BufferTypeToDataRecordType(DataType type);

        /// <summary>
        /// Converts a pipeline buffer type to one that is managed
        /// </summary>
        /// <param name="dt"></param>
        /// <param name="isLong"></param>
        /// <returns></returns>
        DataType ConvertBufferDataTypeToFitManaged(DataType dt, ref bool isLong);
    }
}
