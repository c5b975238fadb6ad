using System;
using System.IO;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    ///     Interface for fields that may or may not have read/write capability.
    ///     COMPARE LOGIC: Object values must be readily comparable to each other for key comparison purposes. Column values are always
    ///     assumed comparable.
    /// </summary>
    public interface ITypeComparer
    {
        /// <summary>
        /// Gets a value indicating whether this instance can compare the value of two columns with 
        /// each other inside its parent row instance.
        /// </summary>
        /// <remarks>
        /// Values are usually compared for sorting purposes.
        /// </remarks>
        bool CanCompareKeys { get; }

        /// <summary>
        /// Gets a value that specifies whether this instance can be serialized
        /// into a <see cref="System.IO.BinaryWriter" />.
        /// </summary>
        bool CanSerialize { get; }

        /// <summary>
        /// Gets the <see cref="T:System.Type" /> of the value of the parent column.
        /// </summary>
        Type ColumnType { get; }

        /// <summary>
        /// Compare two column values to each other.
        /// </summary>
        /// <param name="left">left side value</param>
        /// <param name="right">right side value</param>
        /// <returns>sorted ordered value for all possible values</returns>
        int CompareKeys(object left, object right);

        /// <summary>
        /// Read an object from the reader
        /// </summary>
        /// <param name="reader">reader to read from</param>
        /// <returns>Object at current reader position</returns>
        object Read(BinaryReader reader);

        /// <summary>
        /// Write an object to the writer
        /// </summary>
        /// <param name="value">The object to write</param>
        /// <param name="writer">The <see cref="BinaryWriter"/> to write to</param>
        void Write(object value, BinaryWriter writer);
    }
}
