/*
 * Supplies a tab as the delimiter for the shared delimited-row writer.
 */
namespace GarbeNix.Common.Sql.DataGrid.Formatting.Formatters
{
    internal class TabDelimitedGridFormatter : DelimitedGridFormatter
    {
        protected override char Delimiter => '\t';
    }
}
