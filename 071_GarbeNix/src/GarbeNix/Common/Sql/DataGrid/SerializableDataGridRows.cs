namespace GarbeNix.Common.Sql.DataGrid
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// This custom serializer allows serializing and reserializing an entire set of data of type DataGridRows.
    /// </summary>
    public class SerializableDataGridRows
    {
        /// <summary>
        /// All per-column lists are parallel: index i in headings, type names, .NET type names and
        /// unknown-assembly flags describes the same column. They are public read-write so
        /// XmlSerializer can rebuild them through the parameterless constructor. That constructor
        /// is marked obsolete as an error, so direct calls fail to compile while serialization can
        /// still use it.
        /// </summary>
        private List<string> gridHeadings;

        private List<SerializableDataGridRow> gridRows;

        private List<string> gridTypeNames;

        private List<string> gridTypeNetNames;

        private List<bool> unknownAssemblyTypes;
		
        /// <summary>
        /// Initializes a new instance of the <see cref="SerializableDataGridRows"/> class.
        /// </summary>
        [Obsolete("The parameterless constructor to the SerialisableDataGridRows class is provided for XML serialization only and should not be called.", true)]
        public SerializableDataGridRows()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SerializableDataGridRows"/> class.
        /// </summary>
        /// <param name="rows">The row set.</param>
        public SerializableDataGridRows(DataGridRows rows)
        {
            if (rows == null)
            {
                throw new ArgumentNullException("rows");
            }

            // The column count is stored on its own so it survives even when there are no rows.
            this.ColumnCount = rows.ColumnCount;
            this.ResultLimitReached = rows.ResultLimitReached;
            // Each list is copied, so later changes to the source set do not alter this snapshot.
            this.GridHeadings = new List<string>(rows.GridHeadings);
            this.GridTypeNetNames = new List<string>();
            foreach (Type t in rows.GridTypes)
            {
                // Type.ToString gives the namespace-qualified name without an assembly, for
                // example "System.Int32". Reloading has to resolve the type from that name alone.
                this.GridTypeNetNames.Add(t.ToString());
            }

            // One flag per column, kept in the same order as GridTypeNetNames.
            this.UnknownAssemblyTypes = new List<bool>(rows.UnknownAssemblyTypes);
            this.GridTypeNames = new List<string>(rows.GridTypeNames);

            // and then store the actual values
            this.GridRows = new List<SerializableDataGridRow>();
            // Rows are added in enumeration order, so reloaded rows keep their original order.
            foreach (DataGridRow row in rows)
            {
                this.GridRows.Add(new SerializableDataGridRow(row));
            }
        }

        /// <summary>
        /// Gets or sets the column count.
        /// </summary>
        /// <value>The column count.</value>
        public int ColumnCount { get; set; }

        /// <summary>
        /// Gets or sets the grid headings.
        /// </summary>
        /// <value>The grid headings.</value>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Serializable.")]
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists", Justification = "Serializable.")]
        public List<string> GridHeadings
        {
            get
            {
                return this.gridHeadings;
            }

            set
            {
                this.gridHeadings = value;
            }
        }

        /// <summary>
        /// Gets or sets the grid rows.
        /// </summary>
        /// <value>The grid rows.</value>
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists", Justification = "Serializable.")]
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Serializable.")]
        public List<SerializableDataGridRow> GridRows
        {
            get
            {
                return this.gridRows;
            }

            set
            {
                this.gridRows = value;
            }
        }

        /// <summary>
        /// Gets or sets the grid type names.
        /// </summary>
        /// <value>The grid type names.</value>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Serializable.")]
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists", Justification = "Serializable.")]
        public List<string> GridTypeNames
        {
            get
            {
                return this.gridTypeNames;
            }

            set
            {
                this.gridTypeNames = value;
            }
        }

        /// <summary>
        /// Gets or sets the grid type net names.
        /// </summary>
        /// <value>The grid type net names.</value>
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists", Justification = "Serializable.")]
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Serializable.")]
        public List<string> GridTypeNetNames
        {
            get
            {
                return this.gridTypeNetNames;
            }

            set
            {
                this.gridTypeNetNames = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [result limit reached].
        /// </summary>
        /// <value><c>true</c> if [result limit reached]; otherwise, <c>false</c>.</value>
        public bool ResultLimitReached { get; set; }

        /// <summary>
        /// Gets or sets the unknown assembly types.
        /// </summary>
        /// <value>The unknown assembly types.</value>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Serializable.")]
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists", Justification = "Serializable.")]
        public List<bool> UnknownAssemblyTypes
        {
            get
            {
                return this.unknownAssemblyTypes;
            }

            set
            {
                this.unknownAssemblyTypes = value;
            }
        }
    }
}
