namespace GarbeNix.Common.Sql.DataGrid
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;

    /// <summary>
    /// This custom serializer allows serializing and reserialzing a single row of data.
    /// </summary>
    public class SerializableDataGridRow
    {
        private List<string> data;

        /// <summary>
        /// Initializes a new instance of the <see cref="SerializableDataGridRow"/> class.
        /// </summary>
        /// <param name="row">The data grid row.</param>
        public SerializableDataGridRow(DataGridRow row)
        {
            // Each cell is stored as an invariant-culture string, so the text reloads the same
            // under any culture. No type is kept per value. Reading a row back needs the column
            // types in the same order, as the DataGridRow constructor that takes netTypes does.
            this.Data = new List<string>(from object datum in row
                                         select InvariantObjectFormatter.GetFormattedString(datum));
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SerializableDataGridRow"/> class.
        /// </summary>
        [Obsolete("The parameterless constructor to the SerialisableDataGridRow class is provided for XML serialization only and should not be called.", true)]
        public SerializableDataGridRow()
        {
        }

        /// <summary>
        /// The serializable values of this datagrid row.
        /// </summary>
        /// <value>The data.</value>
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists", Justification = "Serializable.")]
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Serializable.")]
        public List<string> Data
        {
            get
            {
                return this.data;
            }

            // The setter is public so XmlSerializer can fill the list on reload.
            set
            {
                this.data = value;
            }
        }
    }
}
