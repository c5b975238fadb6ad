/*
 * Maps a GridFormattingStyle to a new formatter instance on every call. Callers can read
 * RequiresAlignment on the result to decide whether to compute column widths before calling
 * Format.
 */
namespace GarbeNix.Common.Sql.DataGrid.Formatting
{
    internal static class StyledGridFormatterFactory
    {
        public static IStyledGridFormatter GetStyleGridFormatter(GridFormattingStyle style)
        {
            switch (style)
            {
                case GridFormattingStyle.Boxed:
                    return new Formatters.BoxedStyledGridFormatter();
                case GridFormattingStyle.CommaSeparated:
                    return new Formatters.CommaDelimitedGridFormatter();
                case GridFormattingStyle.TabSeparated:
                    return new Formatters.TabDelimitedGridFormatter();
                case GridFormattingStyle.SpaceSeparated:
                    return new Formatters.SpaceDelimitedGridFormatter();
                case GridFormattingStyle.PipeSeparated:
                    return new Formatters.PipeDelimitedGridFormatter();
                // Any style not matched above, including unexpected enum values, gets the
                // column-aligned formatter.
                default:
                    return new Formatters.ColumnAlignedStyledGridFormatter();
            }
        }
    }
}
