using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.DataComparison.Comparison;
using Xunit;

namespace GarbeNix.LegiTest.DataComparison.Tests
{
    public class DifferenceLoggerTests
    {
        [Fact]
        public void EqualRowsLoggedAlongsideDoNotTakeTheDifferentRowDescriptions()
        {
            var manifest = new ComparisonManifest();
            manifest.KeyColumnMappings.Add(new KeyColumnMapping(new GridSortKey(0, false, "Id"), new GridSortKey(0, false, "Id")));
            manifest.ComparisonColumnMappings.Add(new ComparisonColumnMapping(1, 1, ValueComparisonType.ExactValue, string.Empty, "Amount", "Amount"));
            var left = GridComparerTests.Load(new object[] { 1, 10m }, new object[] { 2, 20m }, new object[] { 3, 30m });
            var right = GridComparerTests.Load(new object[] { 1, 10m }, new object[] { 2, 20m }, new object[] { 3, 31m });

            using (var comparer = new GridComparer(manifest, left, right) { IncludeEqualRows = true })
            using (var logger = comparer.Compare(1))
            {
                Assert.Equal(1, logger.DifferentRows);
                Assert.Equal("The key values from each row were: (3)", logger.DifferentRowsDescription);
            }
        }
    }
}
