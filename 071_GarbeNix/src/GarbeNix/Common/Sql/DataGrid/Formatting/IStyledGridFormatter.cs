/*
 * Contract for turning a string grid into text; RequiresAlignment says whether column widths must
 * be supplied.
 */
namespace GarbeNix.Common.Sql.DataGrid.Formatting
{
    internal interface IStyledGridFormatter
    {
        bool RequiresAlignment { get; }

        string Format(string[][] grid, string[] headings, int[] alignments, bool[] rightAligned, int columnCount);
    }
}
