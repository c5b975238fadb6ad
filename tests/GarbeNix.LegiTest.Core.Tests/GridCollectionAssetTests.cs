using System.Data;
using System.IO;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Core.Assets;
using Xunit;

namespace GarbeNix.LegiTest.Core.Tests
{
    public class GridCollectionAssetTests
    {
        [Fact]
        public void ContentReadAfterTheGridsWereParsedReplacesThem()
        {
            var asset = new GridCollectionAsset { Grids = Grids("old") };
            var stored = new GridCollectionAsset { Grids = Grids("new") };
            var content = new MemoryStream();
            stored.WriteContent(content);

            asset.ReadContent(new MemoryStream(content.ToArray()));

            Assert.Equal("new", asset.Grids[0].ColumnName(0));
        }

        private static GridCollection Grids(string columnName)
        {
            var table = new DataTable();
            table.Columns.Add(columnName, typeof(int));
            table.Rows.Add(1);
            return new GridCollection(new DataTableReader(table), false);
        }
    }
}
