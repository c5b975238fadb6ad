using System;
using System.Data;
using GarbeNix.Common.Sql.DataGrid.Formatting;
using GarbeNix.Common.Sql.RowStoreGrid;
using Xunit;

namespace GarbeNix.Common.Sql.Tests
{
    public class GridFormatterTests
    {
        private static string Format(GridFormattingStyle style)
        {
            var table = new DataTable();
            table.Columns.Add("Id", typeof(int));
            table.Columns.Add("Name", typeof(string));
            table.Rows.Add(7, "a,b");
            table.Rows.Add(10, "c");
            using (var grid = new Grid(table.CreateDataReader(), false))
            {
                var options = new GridFormattingOptions { Style = style, RightAlignNumerics = true };
                return GridFormatter.FormatGrid(grid, options, new CacheableRowItemProperties());
            }
        }

        private static string Lines(params string[] lines)
        {
            return string.Join(Environment.NewLine, lines) + Environment.NewLine;
        }

        [Fact]
        public void DelimitedStylesQuoteOnlyCellsHoldingTheDelimiter()
        {
            Assert.Equal(Lines("Id,Name", "7,\"a,b\"", "10,c"), Format(GridFormattingStyle.CommaSeparated));
            Assert.Equal(Lines("Id|Name", "7|a,b", "10|c"), Format(GridFormattingStyle.PipeSeparated));
            Assert.Equal(Lines("Id\tName", "7\ta,b", "10\tc"), Format(GridFormattingStyle.TabSeparated));
        }

        [Fact]
        public void CommaSeparatedStyleQuotesACellThatBeginsWithAQuote()
        {
            var table = new DataTable();
            table.Columns.Add("Name", typeof(string));
            table.Rows.Add("\"x\" y");
            using (var grid = new Grid(table.CreateDataReader(), false))
            {
                var options = new GridFormattingOptions { Style = GridFormattingStyle.CommaSeparated };
                Assert.Equal(Lines("Name", "\"\"\"x\"\" y\""), GridFormatter.FormatGrid(grid, options, new CacheableRowItemProperties()));
            }
        }

        [Fact]
        public void BoxedStyleAlignsColumnsAndRightAlignsNumbers()
        {
            Assert.Equal(Lines(
                "+----+------+",
                "| Id | Name |",
                "+----+------+",
                "|  7 | a,b  |",
                "| 10 | c    |",
                "+----+------+"), Format(GridFormattingStyle.Boxed));
        }
    }
}
