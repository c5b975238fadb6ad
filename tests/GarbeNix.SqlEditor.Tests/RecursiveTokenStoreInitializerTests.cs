using System.Linq;
using GarbeNix.SqlEditor.Tokenization;
using GarbeNix.SqlEditor.Tokenization.Stores;
using Xunit;

namespace GarbeNix.SqlEditor.Tests
{
    public class RecursiveTokenStoreInitializerTests
    {
        [Fact]
        public void QualifiedStarAfterAnotherColumnExpandsSourceColumns()
        {
            const string sql = "WITH c AS (SELECT a = 1, b = 2 FROM t) SELECT x = 1, c.* FROM c";

            var store = RecursiveTokenStoreTests.ParseWithStores(sql, sql.Length);

            var columns = store.DataStoreList[0].Columns.Select(c => c.ColumnName);
            Assert.Equal(new[] { "x", "a", "b" }, columns);
        }

        [Fact]
        public void CteColumnListTakesColumnsOfItsBody()
        {
            const string sql = "WITH c (p, q) AS (SELECT a = 1, b = 2 FROM t) SELECT p FROM c";

            var store = RecursiveTokenStoreTests.ParseWithStores(sql, sql.Length);

            var cte = store.First(rts => rts.Text == "c").AssociatedDataStore;
            Assert.Equal(DataStoreType.Cte, cte.StoreType);
            Assert.Equal(new[] { "a", "b" }, cte.Columns.Select(c => c.OriginalName));
        }
    }
}
