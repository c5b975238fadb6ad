using System;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable
{
    public class DimensionColumn
    {
        private string _id = String.Empty;

        /// <summary>
        /// A column made this way still gets its own ID. Its other properties stay unset and
        /// Include is false.
        /// </summary>
        public DimensionColumn()
        {
            _id = Guid.NewGuid().ToString();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DimensionColumn"/> class.
        /// </summary>
        /// <param name="columnName">Name of the column.</param>
        /// <param name="alias">The alias.</param>
        /// <param name="defaultValue">The default value.</param>
        /// <exception cref="System.ArgumentNullException">columnName</exception>
        public DimensionColumn(string columnName, string alias, string defaultValue)
        {
            // An empty name is rejected too, and it also raises ArgumentNullException.
            if (string.IsNullOrEmpty(columnName))
            {
                throw new ArgumentNullException("columnName");
            }

            // Alias and defaultValue may be null. The default is stored as object, though only a
            // string comes in here.
            this.ColumnName = columnName;
            this.Alias = alias;
            this.DefaultValue = defaultValue;
            // Each instance gets a new GUID, so two columns with equal names still have different
            // IDs.
            this._id = Guid.NewGuid().ToString();

        }

        /// <summary>
        /// Gets the id.
        /// </summary>
        /// <value>
        /// The id.
        /// </value>
        public string ID
        {
            get
            {
                return this._id;
            }

            // A settable ID lets a saved value replace the generated one, so FindColumnById
            // matches across reloads.
            set
            {
                this._id = value;
            }
        }

        /// <summary>
        /// Gets the name of the column.
        /// </summary>
        /// <value>
        /// The name of the column.
        /// </value>
        public string ColumnName { get; set; }

        /// <summary>
        /// Gets the column alias.
        /// </summary>
        /// <value>
        /// The column alias.
        /// </value>
        public string Alias { get; set; }

        /// <summary>
        /// Gets the default value.
        /// </summary>
        /// <value>
        /// The default value.
        /// </value>
        public object DefaultValue { get; set; }

        /// <summary>
        /// Gets a value indicating whether this <see cref="DimensionColumn"/> is include.
        /// </summary>
        /// <value>
        ///   <c>true</c> if include; otherwise, <c>false</c>.
        /// </value>
        public bool Include { get; set; }
    }
}
