/*
 * Supplies a pipe as the delimiter for the shared delimited-row writer.
 */
namespace GarbeNix.Common.Sql.DataGrid.Formatting.Formatters
{
    internal class PipeDelimitedGridFormatter : DelimitedGridFormatter
    {
        protected override char Delimiter => '|';
    }
}
