using ActiproSoftware.Text;
using GarbeNix.SqlEditor.Tokenization.Stores;
using Xunit;

namespace GarbeNix.SqlEditor.Tests
{
    public class DataStoreColumnTests
    {
        [Fact]
        public void InheritedAliasKeepsSourceNameAsOriginalName()
        {
            var source = new DataStoreColumn("a", new TextRange(0, 1), null) { OriginalNameIsInheritable = true };

            var aliased = DataStoreColumn.InheritColumn("b", source, new TextRange(2, 3), null);

            Assert.Equal("b", aliased.ColumnName);
            Assert.Equal("a", aliased.OriginalName);
        }
    }
}
