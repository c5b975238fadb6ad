namespace BatchRunner
{
    using System.Collections.Generic;

    /// <summary>
    /// Holds layout state that carries from one printed page to the next within a single print job.
    /// </summary>
    internal class PrintState
    {
        private IList<int> columnWidths;

        /// <summary>
        /// Initializes a new instance of the <see cref="PrintState"/> class.
        /// </summary>
        public PrintState()
        {
            // The width list is created once and is only ever filled or emptied. Its setter is
            // private, so the list instance never changes.
            this.ColumnWidths = new List<int>();
        }

        /// <summary>
        /// Gets the list of column widths.
        /// </summary>
        /// <value>The column widths.</value>
        public IList<int> ColumnWidths
        {
            get
            {
                return this.columnWidths;
            }

            private set
            {
                this.columnWidths = value;
            }
        }

        /// <summary>
        /// Gets or sets the current line.
        /// </summary>
        /// <value>The current line.</value>
        public int CurrentLine { get; set; }

        /// <summary>
        /// Gets or sets the next page start x.
        /// </summary>
        /// <value>The next page start x.</value>
        public int NextPageStartX { get; set; }

        /// <summary>
        /// Gets or sets the next page start y.
        /// </summary>
        /// <value>The next page start y.</value>
        public int NextPageStartY { get; set; }
        
        /// <summary>
        /// Gets or sets a value indicating whether [print scale calculated].
        /// </summary>
        /// <value><c>true</c> if [print scale calculated]; otherwise, <c>false</c>.</value>
        public bool PrintScaleCalculated { get; set; }
    }
}
