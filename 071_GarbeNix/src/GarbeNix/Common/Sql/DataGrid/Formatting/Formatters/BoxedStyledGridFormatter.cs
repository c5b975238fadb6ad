/*
 * Renders a grid of strings as a text table framed by +-…-+ border lines, with cells separated by
 * " | " and each column padded to its width from alignments. Format writes everything into one
 * StringBuilder. When headings are given it writes a border and the heading row. It then writes a
 * border, every data row and a closing border. AppendRow and AppendSeparator share one layout: two
 * characters before the first column, three between columns and two after the last, so the borders
 * line up with the cell edges.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;

namespace GarbeNix.Common.Sql.DataGrid.Formatting.Formatters
{
    [Localizable(false)]
    internal class BoxedStyledGridFormatter : IStyledGridFormatter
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
            var dataGridBuilder = new StringBuilder();

            // Both helpers compare the column index against this to choose the closing text and
            // the line break instead of the inner separator.
            var lastColumnIndex = columnCount - 1;

            // output top border
            if (headings != null)
            {
                // With headings the output opens with border, heading row, border; without them
                // only the border below runs above the data.
                AppendSeparator(alignments, dataGridBuilder, columnCount, lastColumnIndex);
                AppendRow(alignments, rightAligned, dataGridBuilder, columnCount, lastColumnIndex, headings);
            }
            AppendSeparator(alignments, dataGridBuilder, columnCount, lastColumnIndex);

            foreach (var row in grid)
            {
                AppendRow(alignments, rightAligned, dataGridBuilder, columnCount, lastColumnIndex, row);
            }

            // Closes the table, so even an empty grid yields two border lines, or three with
            // headings.
            AppendSeparator(alignments, dataGridBuilder, columnCount, lastColumnIndex);
            return dataGridBuilder.ToString();
        }

        /// <summary>
        /// Expects row, alignments and rightAligned to hold at least columnCount entries each.
        /// </summary>
        private static void AppendRow(IList<int> alignments, IList<bool> rightAligned, StringBuilder outputBuilder, int columnCount, int lastColumnIndex, IList<string> row)
        {
            outputBuilder.Append("| ");
            for (var ci = 0; ci < columnCount; ci++)
            {
                // With width 5, "42" becomes "   42" when right-aligned and "42   " otherwise;
                // PadLeft and PadRight never shorten a longer value.
                outputBuilder.Append(rightAligned[ci] ? row[ci].PadLeft(alignments[ci]) : row[ci].PadRight(alignments[ci]));

                if (ci == lastColumnIndex)
                {
                    outputBuilder.AppendLine(" |");
                }
                else
                {
                    outputBuilder.Append(" | ");
                }
            }
        }

        private static void AppendSeparator(IList<int> alignments, StringBuilder outputBuilder, int columnCount, int lastColumnIndex)
        {

            outputBuilder.Append("+-");
            for (var ci = 0; ci < columnCount; ci++)
            {
                // Widths 3 and 2 give "+-----+----+", twelve characters, matching the row "| abc |
                // de |".
                outputBuilder.Append(new string('-', alignments[ci]));

                if (ci == lastColumnIndex)
                {
                    outputBuilder.AppendLine("-+");
                }
                else
                {
                    outputBuilder.Append("-+-");
                }
            }
        }
    }
}
