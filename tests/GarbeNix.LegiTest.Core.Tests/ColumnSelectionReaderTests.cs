using System.Data;
using GarbeNix.LegiTest.Core.Helper;
using Xunit;

namespace GarbeNix.LegiTest.Core.Tests
{
    public class ColumnSelectionReaderTests
    {
        [Fact]
        public void ExcludedColumnIsLeftOutOfTheSchemaAndOfTheNextResultSet()
        {
            var orders = new DataTable();
            orders.Columns.Add("Id", typeof(int));
            orders.Columns.Add("Note", typeof(string));
            orders.Columns.Add("Amount", typeof(decimal));
            orders.Rows.Add(1, "first", 9.5m);
            var customers = new DataTable();
            customers.Columns.Add("Note", typeof(string));
            customers.Columns.Add("Name", typeof(string));
            customers.Rows.Add("vip", "Ann");

            using (var reader = new ColumnSelectionReader(new DataTableReader(new[] { orders, customers }), "Note"))
            {
                Assert.Equal(2, reader.GetSchemaTable().Rows.Count);
                Assert.True(reader.NextResult());
                Assert.True(reader.Read());
                Assert.Equal(1, reader.FieldCount);
                Assert.Equal("Name", reader.GetName(0));
                Assert.Equal("Ann", reader.GetValue(0));
            }
        }
    }
}
