using System;
using System.CodeDom;

using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable
{
    /// <summary>
    /// Class FactTableMapping
    /// </summary>
    public class FactTableMapping
    {
        /// <summary>
        /// Gets or sets the destination column.
        /// </summary>
        /// <value>The destination column.</value>
        public string DestinationColumn { get; set; }
        /// <summary>
        /// Gets or sets the source column.
        /// </summary>
        /// <value>The name of the source column.</value>
        public string SourceColumnName { get; set; }
        /// <summary>
        /// Gets or sets the aliased source.
        /// </summary>
        /// <value>The name of the aliased source.</value>
        public string AliasedSourceName { get; set; }
        /// <summary>
        /// Gets or sets a value indicating whether this instance is key.
        /// </summary>
        /// <value><c>true</c> if this instance is key; otherwise, <c>false</c>.</value>
        public bool IsKey { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is identity.
        /// </summary>
        /// <value><c>true</c> if this instance is identity; otherwise, <c>false</c>.</value>
        public bool IsIdentity { get; set; }
    }

    /// <summary>
    /// Class SourceColumn
    /// </summary>
    public class SourceColumn
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SourceColumn"/> class.
        /// </summary>
        public SourceColumn()
        {

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SourceColumn"/> class.
        /// </summary>
        /// <param name="lineageId">The lineage id.</param>
        /// <param name="columnName">Name of the column.</param>
        /// <exception cref="System.ArgumentNullException">columnName</exception>
        public SourceColumn(int lineageId, string columnName)
        {
            // An empty name is rejected the same way as null, so a SourceColumn built through this
            // constructor always has a non-empty ColumnName; the parameterless constructor leaves
            // it null.
            if (String.IsNullOrEmpty(columnName))
            {
                throw new ArgumentNullException("columnName");
            }
            // The lineage id is stored as given, with no range check, so zero or negative values
            // are accepted.
            LineageId = lineageId;
            ColumnName = columnName;
        }
        /// <summary>
        /// Gets or sets the lineage id.
        /// </summary>
        /// <value>The lineage id.</value>
        public int LineageId { get; set; }
        /// <summary>
        /// Gets or sets the name of the column.
        /// </summary>
        /// <value>The name of the column.</value>
        public string ColumnName { get; set; }
    }
}
