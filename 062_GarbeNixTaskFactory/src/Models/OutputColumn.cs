namespace GarbeNix.TaskFactory.Models
{
    using System;
    using System.Collections.Generic;
    using System.Windows;

    using Microsoft.SqlServer.Dts.Pipeline;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime.Wrapper;

    using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;

    /// <summary>
    /// An output column object
    /// </summary>
    public class OutputColumn : DependencyObject, IOutputColumn
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="OutputColumn"/> class.
        /// </summary>
        public OutputColumn()
        {
            this.Properties = new List<CustomProperty>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="OutputColumn"/> class.
        /// </summary>
        /// <param name="column">The column.</param>
        /// <exception cref="ArgumentNullException">column</exception>
        public OutputColumn(IDTSOutputColumn100 column)
        {
            // Null is rejected up front, because every following line dereferences the column.
            if (column == null)
            {
                throw new ArgumentNullException("column");
            }

            // ColumnMetadata is not set here and stays null until assigned.
            this.Name = column.Name;
            this.DataType = column.DataType;
            this.Length = column.Length;
            this.Precision = column.Precision;
            this.Scale = column.Scale;
            // LineageID is the identifier that downstream components use to refer to this column,
            // so it is copied together with the type facets.
            this.LineageID = column.LineageID;
            this.CodePage = column.CodePage;
            // Properties start empty; the wrapper assigns the mapped column custom properties
            // through the object initializer once this constructor finishes.
            this.Properties = new List<CustomProperty>();
        }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the type of the data.
        /// </summary>
        public DataType DataType { get; set; }

        /// <summary>
        /// Gets or sets the length.
        /// </summary>
        public int Length { get; set; }

        /// <summary>
        /// Gets or sets the precision.
        /// </summary>
        public int Precision { get; set; }

        /// <summary>
        /// Gets or sets the scale.
        /// </summary>
        public int Scale { get; set; }

        /// <summary>
        /// Gets or sets the lineage identifier.
        /// </summary>
        public int LineageID { get; set; }

        /// <summary>
        /// Gets or sets the meta data.
        /// </summary>
        public object ColumnMetadata { get; set; }

        /// <summary>
        /// Gets or sets the code page.
        /// </summary>
        public int CodePage { get; set; }

        /// <summary>
        /// Gets or sets the properties.
        /// </summary>
        public IList<CustomProperty> Properties { get; set; }
    }
}
