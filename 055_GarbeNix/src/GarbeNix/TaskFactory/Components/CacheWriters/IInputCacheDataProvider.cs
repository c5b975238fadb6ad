using System.Data;
using Microsoft.SqlServer.Dts.Pipeline;

namespace GarbeNix.TaskFactory.Components.CacheWriters
{
    /// <summary>
    /// Input cacher
    /// </summary>
    public interface IInputCacheDataProvider
    {
        /// <summary>
        /// Add an individual data row to the cache
        /// </summary>
        /// <param name="input"></param>
        /// <param name="dr"></param>
        void AddRow(string input, DataRow dr);

        /// <summary>
        /// Add multiple rows to the input source cache
        /// </summary>
        /// <param name="input"></param>
        /// <param name="rows"></param>
        void AddRows(string input, DataRow[] rows);

        /// <summary>
        /// Pipeline Buffer being Processed
        /// </summary>
        PipelineBuffer Buffer { get; set; }

        /// <summary>
        /// Clear cache tables and keysets
        /// </summary>
        void ClearCache();

        /// <summary>
        /// Get data from the cache
        /// </summary>
        /// <param name="sourceMapping"></param>
        /// <returns></returns>
        string GetData(string sourceMapping);

        /// <summary>
        /// Return the buffer cache
        /// </summary>
        /// <returns></returns>
        DataSet GetBufferCache();

        /// <summary>
        /// Get the input cache table
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        DataTable GetInputCacheTable(string name);

        /// <summary>
        /// Buffer wrapper
        /// </summary>
        IPipelineBufferWrapper BufferWrapper { get; set; }

        /// <summary>
        /// Moves to the next row in the data cache for the specified input
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        bool MoveNext(string input);
    }
}
