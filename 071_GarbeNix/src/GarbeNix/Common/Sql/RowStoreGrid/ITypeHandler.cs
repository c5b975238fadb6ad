using System.IO;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    ///<summary>
    /// Type handlers perform the type-sensitive execution for loading a column from a data reader, serializing a column, 
    /// deserializing a column to objects, and comparing objects to each other
    ///</summary>
    public interface ITypeHandler : ITypeComparer
    {
        /// <summary>
        ///     Specifies the column index this handler uses to refer to a value
        /// </summary>
        int ColumnIndex { get; }

        /// <summary>
        ///     The column name. Can be null.
        /// </summary>
        string ColumnName { get; }

        /// <summary>
        ///     Type name for the column type
        /// </summary>
        string DataTypeName { get; }

        /// <summary>
        ///     Compare two columns to each other.
        /// </summary>
        /// <param name="left">the left grid row</param>
        /// <param name="right">the right grid row</param>
        int CompareKeys(IGridRow left, IGridRow right);

        /// <summary>
        ///     Read the column from a reader
        /// <param name="row">the row instance containing this instance</param>
        /// <param name="reader">the reader to read from</param>
        /// </summary>
        void Read(IGridRow row, BinaryReader reader);

        /// <summary>Write the column to a writer</summary>
        /// <param name="row">The row object to read from</param>
        /// <param name="writer">the writer to write from</param>
        void Write(IGridRow row, BinaryWriter writer);
    }
}
