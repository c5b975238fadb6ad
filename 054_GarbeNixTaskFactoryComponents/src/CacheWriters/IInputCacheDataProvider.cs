using System.Data;
using Microsoft.SqlServer.Dts.Pipeline;

namespace GarbeNix.TaskFactory.Components.CacheWriters
{
    /// <summary>
    /// Specifies Cache Data Provider behavior so that a consumer of the InputCacheWriter class can
    /// be utilized with a variety of sources without being coupled to the TF Source only
    /// </summary>
    public interface IInputCacheDataProvider
    {
        /// <summary>
        /// Stages one row under the named input until ClearCache is called.
        /// </summary>
        void AddRow(string input, DataRow dr);

        void AddRows(string input, DataRow[] rows);

        /// <summary>
        /// Clears the internal cache
        /// </summary>
        void ClearCache();

        /// <summary>
        /// The pipeline buffer
        /// </summary>
        PipelineBuffer Buffer { get; set; }

        /// <summary>
        /// Pull the internal data cache
        /// </summary>
        DataSet GetBufferCache();

        /// <summary>
        /// Gets the data table of the input with the given name
        /// </summary>
        DataTable GetInputCacheTable(string name);

        /// <summary>
        /// Returns a value selected by a mapping expression from the staged data.
        /// </summary>
        string GetData(string sourceMapping);

        /// <summary>
        /// Advances the read position of the named input. False means there are no more rows.
        /// </summary>
        bool MoveNext(string input);

        IPipelineBufferWrapper BufferWrapper { get; set; }
    }
}
