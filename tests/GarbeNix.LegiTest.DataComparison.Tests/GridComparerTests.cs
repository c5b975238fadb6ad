using System;
using System.Data;
using System.IO;
using System.Linq;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.DataComparison.Aggregation;
using GarbeNix.LegiTest.DataComparison.Comparison;
using Xunit;

namespace GarbeNix.LegiTest.DataComparison.Tests
{
    public class GridComparerTests
    {
        internal static Grid Load(params object[][] rows)
        {
            var table = new DataTable();
            table.Columns.Add("Id", typeof(int));
            table.Columns.Add("Amount", typeof(decimal));
            foreach (var row in rows)
            {
                table.Rows.Add(row);
            }

            return new GridCollection(table.CreateDataReader(), false)[0];
        }

        private static ComparisonManifest Manifest(ValueComparisonType comparisonType, string comparerData)
        {
            var manifest = new ComparisonManifest();
            manifest.KeyColumnMappings.Add(new KeyColumnMapping(new GridSortKey(0, false, "Id"), new GridSortKey(0, false, "Id")));
            manifest.ComparisonColumnMappings.Add(new ComparisonColumnMapping(1, 1, comparisonType, comparerData, "Amount", "Amount"));
            manifest.AggregateComparisonColumnMappings.Add(new AggregatedComparisonColumnMapping(1, 1, ValueComparisonType.ExactValue, string.Empty, AggregationType.Sum, "Amount", "Amount"));
            return manifest;
        }

        [Fact]
        public void ComparisonByKeyReportsMatchedMissingExtraAndDifferingRowsAndWritesItsLog()
        {
            // Left: 1, 2, 3, 5; right (unsorted): 4, 3, 1, 2 -- 5 is left only, 4 right only, 2 differs.
            var left = Load(new object[] { 5, 50m }, new object[] { 1, 10m }, new object[] { 3, 30m }, new object[] { 2, 20m });
            var right = Load(new object[] { 4, 40m }, new object[] { 3, 30m }, new object[] { 1, 10m }, new object[] { 2, 21m });

            using (var comparer = new GridComparer(Manifest(ValueComparisonType.ExactValue, string.Empty), left, right) { IncludeEqualRows = true })
            using (var logger = comparer.Compare())
            {
                Assert.Equal(1, logger.LeftOnlyRows);
                Assert.Equal(1, logger.RightOnlyRows);
                Assert.Equal(1, logger.DifferentRows);
                Assert.Equal(1, logger.AggregatesOutOfTolerance);
                Assert.Contains("Row 4: 5", logger.LeftOnlyRowsDescription);
                Assert.Contains("[Amount: 20]", logger.DifferentRowsValueDescription);

                var log = logger.StopWritingAndGetLog(100);
                Assert.True(File.Exists(logger.DataFileName));

                var pairs = log.ToList();
                Assert.Equal(new[] { "1=1", "2<>2", "3=3", "-<>4", "5<>-" }, pairs.Select(p =>
                    (p.LeftRow == null ? "-" : p.LeftRow[0].ToString()) +
                    (p.LeftRow != null && p.RightRow != null && Equals(p.LeftRow[1], p.RightRow[1]) ? "=" : "<>") +
                    (p.RightRow == null ? "-" : p.RightRow[0].ToString())).ToArray());
                Assert.Equal(1, log.LeftOnlyRows);
                Assert.Equal(1, log.DifferentRows);

                var sum = log.AggregationPairResults.Single();
                Assert.Equal(110d, sum.LeftValue);
                Assert.Equal(101d, sum.RightValue);
                Assert.Equal(ValueComparisonResult.NotEqual, sum.Result);
            }
        }

        [Fact]
        public void ValuesWithinTheFixedToleranceAreNotCountedAsDifferent()
        {
            var left = Load(new object[] { 1, 10m }, new object[] { 2, 20m });
            var right = Load(new object[] { 1, 10m }, new object[] { 2, 20.4m });

            using (var comparer = new GridComparer(Manifest(ValueComparisonType.WithinFixedTolerance, "<Settings fixedTolerance=\"0.5\" />"), left, right))
            using (var logger = comparer.Compare())
            {
                Assert.Equal(0, logger.DifferentRows);
                Assert.Equal(0, logger.LeftOnlyRows + logger.RightOnlyRows);
            }
        }

        [Fact]
        public void ALogReadBackCountsOnlyNotEqualAggregatesAsOutOfTolerance()
        {
            var left = Load(new object[] { 1, 10m });
            var right = Load(new object[] { 1, 10m });

            using (var comparer = new GridComparer(Manifest(ValueComparisonType.ExactValue, string.Empty), left, right))
            using (var logger = comparer.Compare())
            {
                Assert.Equal(0, logger.StopWritingAndGetLog(10).AggregatesOutOfTolerance);
            }
        }
    }
}
