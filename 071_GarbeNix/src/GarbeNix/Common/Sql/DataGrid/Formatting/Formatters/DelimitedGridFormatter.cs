using System.ComponentModel;
using System.Text;

namespace GarbeNix.Common.Sql.DataGrid.Formatting.Formatters
{
    /// <summary>
    /// Writes each row as cells joined by a single delimiter; no widths are used, so alignments may
    /// be ignored.
    /// </summary>
    [Localizable(false)]
    internal abstract class DelimitedGridFormatter : IStyledGridFormatter
    {
        protected abstract char Delimiter { get; }

        /// <summary>Signals that a pass that determines column widths is required.</summary>
        public bool RequiresAlignment => false;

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
            // Index of the last column; AppendRow loops up to and including it.
            var lastColumnIndex = columnCount - 1;
            var columnDelimiter = Delimiter;

            if (headings != null)
            {
                AppendRow(outputBuilder, lastColumnIndex, headings, columnDelimiter);
            }

            foreach (var row in grid)
            {
                AppendRow(outputBuilder, lastColumnIndex, row, columnDelimiter);
            }

            return outputBuilder.ToString();
        }

        private static void AppendRow(StringBuilder outputBuilder, int lastColumnIndex, System.Collections.Generic.IList<string> row, char columnDelimiter)
        {
            for (var ci = 0; ci <= lastColumnIndex; ci++)
            {
                var data = row[ci];
                // The expression below starts by finding out whether any double quote is in the string 
                // that is to be placed between two column delimiters. If so, then the string needs to be
                // enclosed in double quotes, provided that the string itself starts with a double quote or
                // contains either the column delimiter or a line-break character. The double quotes that are contained in
                // the string (if any) have to be multiplied by two so that excel interprets them correctly.
                // If no double quote was found in the string, then the string should still be enclosed in 
                // double quotes if the column delimiter or any line-break is found 
                  
                if (data.IndexOf('"') >= 0)
                {
                    // A quote alone does not force quoting unless it opens the cell, so a cell
                    // such as a"b is written unchanged, while "a becomes """a".
                    if (data[0] == '"' || data.IndexOf(columnDelimiter) >= 0 || data.IndexOf('\r') >= 0 || data.IndexOf('\n') >= 0)
                    {
                        outputBuilder.Append('"');
                        // Inner quotes are doubled only when the cell is wrapped. For example,
                        // x"y,z becomes "x""y,z".
                        outputBuilder.Append(data.Replace("\"", "\"\""));
                        outputBuilder.Append('"');
                    }
                    else
                    {
                        outputBuilder.Append(data);
                    }
                }
                else if (data.IndexOf(columnDelimiter) >= 0 || data.IndexOf('\r') >= 0 || data.IndexOf('\n') >= 0)
                {
                    // No quotes to double here, so the cell is wrapped as it stands.
                    outputBuilder.Append('"');
                    outputBuilder.Append(data);
                    outputBuilder.Append('"');
                }
                else
                {
                    outputBuilder.Append(data);
                }
                
                // No delimiter follows the last cell, so each line has exactly columnCount - 1
                // delimiters.
                if (ci < lastColumnIndex)
                {
                    outputBuilder.Append(columnDelimiter);
                }
            }
            outputBuilder.AppendLine();
        }
    }
}
