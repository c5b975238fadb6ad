using Microsoft.SqlServer.Dts.Pipeline;

namespace GarbeNix.TaskFactory.Components
{
    /// <summary>
    /// Pipeline buffer wrapper interface
    /// </summary>
    public interface IPipelineBufferWrapper
    {
        /// <summary>
        /// Add a new buffer abstract row
        /// </summary>
        void AddRow();

        /// <summary>
        /// Get the value set to the specified column index
        /// </summary>
        /// <param name="columnIndex">Column index</param>
        /// <returns></returns>
        object this[int columnIndex] { get; set; }

        /// <summary>
        /// Add blob data to the current row and column
        /// </summary>
        /// <param name="columnIndex">Column index</param>
        /// <param name="data">Data being set</param>
        void AddBlobData(int columnIndex, byte[] data);

        /// <summary>
        /// Add blob data to the current row and column
        /// </summary>
        /// <param name="columnIndex">Column index</param>
        /// <param name="data">Data being set</param>
        /// <param name="count">Length of data to be inserted</param>
        void AddBlobData(int columnIndex, byte[] data, int count);

        /// <summary>
        /// Return the blob length at the specified column index
        /// </summary>
        /// <param name="columnIndex">Column index</param>
        /// <returns></returns>
        uint GetBlobLength(int columnIndex);

        /// <summary>
        /// Return the blob data at the specified index
        /// </summary>
        /// <param name="columnIndex">The column index</param>
        /// <param name="offset">The offset in the blob data to start reading from</param>
        /// <param name="count">The length to read</param>
        /// <returns></returns>
        byte[] GetBlobData(int columnIndex, int offset, int count);

        /// <summary>
        /// Move to the next row of the buffer
        /// </summary>
        /// <returns></returns>
        bool NextRow();

        /// <summary>
        /// Set the column for the specified index to null
        /// </summary>
        /// <param name="columnIndex"></param>
        void SetNull(int columnIndex);

        /// <summary>
        /// Set the end of row set flag
        /// </summary>
        void SetEndOfRowset();

        /// <summary>
        /// Direct row to a specified output
        /// </summary>
        /// <param name="outputId"></param>
        void DirectRow(int outputId);

        /// <summary>
        /// Remove the row fromt the buffer
        /// </summary>
        void RemoveRow();

        /// <summary>
        /// Set error information on a row
        /// </summary>
        /// <param name="outputId"></param>
        /// <param name="errorCode"></param>
        /// <param name="columnId"></param>
        void SetErrorInfo(int outputId, int errorCode, int columnId);

        /// <summary>
        /// Return boolean if the specified column is null
        /// </summary>
        /// <param name="columnIndex"></param>
        /// <returns></returns>
        bool IsNull(int columnIndex);

        /// <summary>
        /// Return the buffer column object
        /// </summary>
        /// <param name="columnIndex"></param>
        /// <returns></returns>
        BufferColumn GetColumnInfo(int columnIndex);

        /// <summary>
        /// Gets a string value from the specified column
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        string GetString(int index);

        /// <summary>
        /// Directs a row to an error stream
        /// </summary>
        /// <param name="outputId"></param>
        /// <param name="errorCode"></param>
        /// <param name="errorColumn"></param>
        void DirectErrorRow(int outputId, int errorCode, int errorColumn);
    }
}
