namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// Input Column Mapping Object
    /// </summary>
    public class InputColumnMapping
    {
        /// <summary>
        /// A mapping pairs one column from each of two inputs; the constructor does not check
        /// either column for null.
        /// </summary>
        InputColumn _firstColumn;
        InputColumn _secondColumn;
        /// <summary>
        /// Initializes a new instance of the <see cref="InputColumnMapping"/> class.
        /// </summary>
        /// <param name="firstColumn">The first column.</param>
        /// <param name="secondColumn">The second column.</param>
        public InputColumnMapping(InputColumn firstColumn, InputColumn secondColumn)
        {
            // Both columns are stored as given, so the name properties below throw when the
            // matching column is null.
            FirstColumn = firstColumn;
            SecondColumn = secondColumn;
        }
        /// <summary>
        /// Gets or sets the first column.
        /// </summary>
        /// <value>
        /// The first column.
        /// </value>
        public InputColumn FirstColumn
        {
            get { return _firstColumn; }
            set { _firstColumn = value; }
        }
        /// <summary>
        /// Gets or sets the second column.
        /// </summary>
        /// <value>
        /// The second column.
        /// </value>
        public InputColumn SecondColumn
        {
            get { return _secondColumn; }
            set { _secondColumn = value; }
        }
        /// <summary>
        /// Gets the first name of the column.
        /// </summary>
        /// <value>
        /// The name of the first column.
        /// </value>
        public string FirstColumnName
        {
            // Throws a NullReferenceException when FirstColumn is null.
            get { return FirstColumn.Name; }
        }
        /// <summary>
        /// Gets the name of the second column.
        /// </summary>
        /// <value>
        /// The name of the second column.
        /// </value>
        public string SecondColumnName
        {
            // Throws a NullReferenceException when SecondColumn is null.
            get { return SecondColumn.Name; }
        }
    }
}
