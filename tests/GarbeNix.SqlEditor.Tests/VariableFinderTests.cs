using System.Linq;
using ActiproSoftware.Text;
using GarbeNix.SqlEditor.Tokenization;
using GarbeNix.SqlEditor.Tokenization.Entities;
using Xunit;

namespace GarbeNix.SqlEditor.Tests
{
    public class VariableFinderTests
    {
        [Fact]
        public void TableVariableKeepsLastColumnWithSizedType()
        {
            const string sql = "DECLARE @t TABLE (id int, total decimal(10, 2))";
            ITextSnapshot snapshot;
            RecursiveTokenStoreTests.Parse(sql, sql.Length, out snapshot);
            var tokens = new PreParsedTokenStore(CursorReferencedTokenStoreFactory.Create(snapshot, sql.Length));

            var table = (TabularEntity)VariableFinder.GetVariableListFromPreParsedTokenStore(snapshot, null, tokens).Single();

            Assert.Equal(new[] { "id int", "total decimal (10, 2)" }, table.Columns.Select(c => c.Name + " " + c.TypeName));
        }
    }
}
