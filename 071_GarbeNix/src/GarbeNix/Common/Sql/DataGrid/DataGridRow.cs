namespace GarbeNix.Common.Sql.DataGrid
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Text;
    using GarbeNix.Common.Sql.RowStoreGrid;

    /// <summary>
    /// This is a single row of data for use in an IRowStoreGrid
    /// </summary>
    public sealed class DataGridRow : IGridRow
    {
        /// <summary>
        /// The length is fixed when the row is built and never changes. Count always equals it.
        /// </summary>
        private readonly object[] cells;

        /// <summary>
        /// Built on first read of RowString and then reused.
        /// </summary>
        private string rowString;

        /// <summary>
        /// Initializes a new instance of the <see cref="DataGridRow"/> class.
        /// </summary>
        /// <param name="itemCount">The item count.</param>
        public DataGridRow(int itemCount)
        {
            // All cells start as null. A negative count throws OverflowException.
            this.cells = new object[itemCount];
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataGridRow"/> class.
        /// </summary>
        /// <param name="row">The row.</param>
        /// <param name="netTypes">The net types.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1", Justification = "Performance critical.")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Performance critical.")]
        public DataGridRow(SerializableDataGridRow row, IList<Type> netTypes)
        {
            if (row == null)
            {
                throw new ArgumentNullException("row");
            }

            if (netTypes == null)
            {
                throw new ArgumentNullException("netTypes");
            }

            // Every stored string needs a type at the same index to be turned back into a value,
            // so the two counts must match.
            if (row.Data.Count != netTypes.Count)
            {
                throw new ArgumentException(
                    string.Format(
                        CultureInfo.CurrentCulture,
                        "There must be the same number of types specified as Data columns ({0}).",
                        row.Data.Count),
                    "netTypes");
            }

            var count = row.Data.Count;
            this.cells = new object[count];
            for (var i = 0; i < count; i++)
            {
                // This reverses the invariant string formatting done by SerializableDataGridRow,
                // using the column type at index i.
                this.cells[i] = InvariantObjectFormatter.GetFormattedObject(
                    row.Data[i],
                    netTypes[i]);
            }
        }

        /// <summary>
        /// Gets the count of column values.
        /// </summary>
        /// <value>The count.</value>
        public int Count
        {
            get
            {
                return this.cells.Length;
            }
        }

        /// <summary>
        /// Gets the row string.
        /// </summary>
        /// <value>The row string.</value>
        public string RowString
        {
            get
            {
                // An empty result is not treated as cached. A row with no cells gives an empty
                // string and is rebuilt on every read.
                if (string.IsNullOrEmpty(this.rowString))
                {
                    var sb = new StringBuilder();
                    foreach (var value in this.cells)
                    {
                        // Every value is followed by a comma, including the last, so values 1 and
                        // "a" give "1,a,".
                        sb.Append(InvariantObjectFormatter.GetFormattedString(value)).Append(",");
                    }

                    this.rowString = sb.ToString();
                }

                return this.rowString;
            }
        }

        /// <summary>
        /// Gets the <see cref="System.Object"/> with the specified index.
        /// </summary>
        /// <value></value>
        public object this[int index]
        {
            get
            {
                // An index outside 0 to Count-1 throws IndexOutOfRangeException.
                return this.cells[index];
            }

            set
            {
                this.cells[index] = value;
            }
        }

        /// <summary>
        /// Clears this data.
        /// </summary>
        public void Clear()
        {
            // The length is kept and only the values are set to null.
            for (int i = 0; i < this.cells.Length; i++)
            {
                this.cells[i] = null;
            }
        }

        /// <summary>
        /// Copies from a row.
        /// </summary>
        /// <param name="gridRow">The row.</param>
        public void CopyFrom(DataGridRow gridRow)
        {
            if (gridRow == null)
            {
                throw new ArgumentNullException("gridRow");
            }

            // Copies as many cells as this row has. The source must be at least as long or
            // IndexOutOfRangeException is thrown. Any extra source cells are ignored. Object
            // references are shared, not cloned.
            for (int i = 0; i < this.cells.Length; i++)
            {
                this.cells[i] = gridRow.cells[i];
            }
        }

        #region IGridRow Members

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>A <see cref="T:System.Collections.IEnumerator" /> that can be used to iterate through the collection.</returns>
        public IEnumerator<object> GetEnumerator()
        {
            // Casting the array to IEnumerable<object> gives the generic enumerator that the array
            // itself implements.
            return ((IEnumerable<object>)this.cells).GetEnumerator();
        }

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>A <see cref="T:System.Collections.IEnumerator" /> that can be used to iterate through the collection.</returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.cells.GetEnumerator();
        }

        /// <summary>
        /// Serializes the specified writer.
        /// </summary>
        /// <param name="writer">The writer.</param>
        /// <param name="typeHandlers">The type handlers.</param>
        /// <exception cref="NotSupportedException">Not needed.</exception>
        public void Serialize(System.IO.BinaryWriter writer, IEnumerable<ITypeHandler> typeHandlers)
        {
            // This row type does not support binary serialization through IGridRow. Any call
            // always throws.
            throw new NotSupportedException();
        }

        #endregion

        #region To support other classes in this assembly

        // need the ability to get access to the object array sometimes.
        internal object[] GetCells()
        {
            // Returns the live array, not a copy, so writes through it change this row.
            return this.cells;
        }

        #endregion
    }
}
