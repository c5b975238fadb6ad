/*
 * Supplies a comma as the delimiter for the shared delimited-row writer.
 */
namespace GarbeNix.Common.Sql.DataGrid.Formatting.Formatters
{
    internal class CommaDelimitedGridFormatter : DelimitedGridFormatter
    {
        protected override char Delimiter => ',';
    }
}
