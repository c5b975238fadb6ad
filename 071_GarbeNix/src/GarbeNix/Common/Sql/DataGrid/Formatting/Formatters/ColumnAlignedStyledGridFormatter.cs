using System.Collections.Generic;
using System.ComponentModel;
using System.Text;

namespace GarbeNix.Common.Sql.DataGrid.Formatting.Formatters
{
    /// <summary>
    /// Aligned columns separated by two spaces, with a dashed line under the headings only when
    /// they are present.
    /// </summary>
    [Localizable(false)]
    internal class ColumnAlignedStyledGridFormatter : IStyledGridFormatter
    {

        /// <summary>Signals that a pass that determines column widths is required.</summary>
        public bool RequiresAlignment => true;

        /// <summary>
        /// Creates a string representation for a given DataGrid.
        /// </summary>
        /// <param name="grid">The grid.</param>
        /// <param name="headings">The headings.</param>
        /// <param name="alignments">The alignments.</param>
        /// <param name="rightAligned">The right aligned.</param>
        /// <param name="columnCount">The column count.</param>
        /// <returns>a formatted representation of a 2-d string grid</returns>
        public string Format(string[][] grid, string[] headings, int[] alignments, bool[] rightAligned, int columnCount)
        {
            var outputBuilder = new StringBuilder();
            // columnCount must be at least one or the last-column lookups go out of range.
            var lastColumnIndex = columnCount - 1;

            if (headings != null)
            {
                AppendRow(alignments, rightAligned, outputBuilder, lastColumnIndex, headings);
                AppendSeparator(alignments, outputBuilder, lastColumnIndex);
            }

            foreach (var row in grid)
            {
                AppendRow(alignments, rightAligned, outputBuilder, lastColumnIndex, row);
            }

            return outputBuilder.ToString();
        }

        private static void AppendSeparator(IList<int> alignments, StringBuilder outputBuilder, int lastColumnIndex)
        {
            for (var ci = 0; ci < lastColumnIndex; ci++)
            {
                outputBuilder.Append(new string('-', alignments[ci]));
                outputBuilder.Append("  ");
            }
            // The last dash run is not followed by spaces, so no line ends in trailing blanks.
            outputBuilder.AppendLine(new string('-', alignments[lastColumnIndex]));
        }

        private static void AppendRow(IList<int> alignments, IList<bool> rightAligned, StringBuilder outputBuilder, int lastColumnIndex, IList<string> row)
        {
            for (var ci = 0; ci < lastColumnIndex; ci++)
            {
                outputBuilder.Append(rightAligned[ci] ? row[ci].PadLeft(alignments[ci]) : row[ci].PadRight(alignments[ci]));
                outputBuilder.Append("  ");
            }
            // The last cell is appended unpadded, so a short final cell leaves no trailing spaces.
            outputBuilder.AppendLine(row[lastColumnIndex]);
        }
    }
}
