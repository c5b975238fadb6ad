/*
 * Maps a GridFormattingStyle to a new GridRenderer instance on each call. GridFormatter uses it to
 * choose the output layout.
 */
namespace BatchRunner
{
    using GarbeNix.Common.Sql.DataGrid.Formatting;

    static class RendererFactory
    {
        public static GridRenderer CreateRenderer(GridFormattingStyle style)
        {
            switch (style)
            {
                case GridFormattingStyle.Boxed:
                    return new GridTableFormatter();
                case GridFormattingStyle.CommaSeparated:
                    return new CsvFormatter();
                case GridFormattingStyle.TabSeparated:
                    return new TabFormatter();
                case GridFormattingStyle.SpaceSeparated:
                    return new SpaceFormatter();
                case GridFormattingStyle.PipeSeparated:
                    return new PipeFormatter();
                // Any style not matched above falls back to PlainTableFormatter, so an unknown
                // value never throws.
                default:
                    return new PlainTableFormatter();
            }
        }
    }
}
