using System.Collections.Generic;

namespace GarbeNix.Common.Sql.DataGrid
{
    /// <summary>
    /// State information about printing.
    /// </summary>
    internal class PrintState
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PrintState"/> class.
        /// </summary>
        public PrintState()
        {
            // The list is created here and its setter is private, so it is never null. Callers
            // fill or clear it in place rather than replacing it.
            ColumnWidths = new List<int>();
        }

        /// <summary>
        /// Whether or not the print scaling has been calculated.
        /// </summary>
        public bool PrintScaleCalculated { get; set; }

        /// <summary>
        /// The current line.
        /// </summary>
        public int CurrentLine { get; set; }

        /// <summary>
        /// The starting point of the next page.
        /// </summary>
        public int NextPageStartX { get; set; }

        /// <summary>
        /// The starting point of the next page.
        /// </summary>
        public int NextPageStartY { get; set; }

        /// <summary>
        /// The column widths.
        /// </summary>
        public IList<int> ColumnWidths { get; private set; }
    }
}
