using System.Collections.Generic;
using System.IO;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    ///     Row interface.  Rows are composed of columns.
    /// </summary>
    public interface IGridRow : IEnumerable<object>
    {
        /// <summary>
        /// Returns the object at the specified column index position.
        /// </summary>
        /// <param name="index">The column index position for which to retrieve the underlying data value.</param>
        object this[int index] { get; set; }

        /// <summary>
        /// Writes this row instance to the specified writer instance.
        /// </summary>
        /// <param name="writer">The writer to use add this row instance to.</param>
        /// <param name="typeHandlers">Typehnanders to control the data access.</param>
        void Serialize(BinaryWriter writer, IEnumerable<ITypeHandler> typeHandlers);
    }
}
