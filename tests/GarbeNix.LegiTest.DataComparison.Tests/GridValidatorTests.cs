using System.Data;
using System.IO;
using System.Linq;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.DataComparison.Aggregation;
using GarbeNix.LegiTest.DataComparison.Comparison;
using GarbeNix.LegiTest.DataComparison.Validation;
using Xunit;

namespace GarbeNix.LegiTest.DataComparison.Tests
{
    public class GridValidatorTests
    {
        [Fact]
        public void RowsBreakingAColumnRuleAndAFailedAggregateAreReportedAfterTheManifestIsStored()
        {
            var table = new DataTable();
            table.Columns.Add("Id", typeof(int));
            table.Columns.Add("Amount", typeof(int));
            table.Rows.Add(1, 5);
            table.Rows.Add(2, 50);
            table.Rows.Add(3, 70);

            var manifest = new ValidationManifest();
            manifest.ValidationColumns.Add(new ValidationColumn(1, ValueComparisonType.LessThan, string.Empty, 60));
            manifest.AggregateValidationColumns.Add(new AggregatedValidationColumn(1, ValueComparisonType.ExactValue, string.Empty, 100, AggregationType.Sum));
            var stored = ValidationManifest.Deserialize(ArraySerializer.WriteToByteArray(manifest, (m, w) => m.Serialize(w)));

            using (var grid = new GridCollection(table.CreateDataReader(), false)[0])
            {
                var result = new GridValidator(stored, grid, 10).Validate();

                Assert.Equal(1, result.ActualValidationFailureCount);
                Assert.Equal(new object[] { 3, 70 }, result.ValidationFailureRows.Single().ToArray());
                var sum = result.AggregationResults.Single();
                Assert.Equal(125d, sum.Value);
                Assert.Equal(ValueComparisonResult.NotEqual, sum.Result);
                Assert.Contains("Row 1: 3, 70", result.FormatErrorRows(5));
            }
        }
    }
}
