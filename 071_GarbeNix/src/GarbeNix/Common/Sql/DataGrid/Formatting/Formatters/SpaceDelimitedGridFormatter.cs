/*
 * Supplies a space as the delimiter for the shared delimited-row writer.
 */
namespace GarbeNix.Common.Sql.DataGrid.Formatting.Formatters
{
    internal class SpaceDelimitedGridFormatter : DelimitedGridFormatter
    {
        protected override char Delimiter => ' ';
    }
}
