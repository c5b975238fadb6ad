using System;
using System.Data;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Tests
{
    // Column metadata is built from a reader's schema rows.
    public class CommonTests
    {
        [Theory]
        [InlineData(typeof(object))]
        [InlineData(null)]
        public void GetDtsTypeFromDataRecord_TypeWithNoBufferMapping_FallsBackToNText(Type columnType)
        {
            var schema = new DataTable();
            schema.Columns.Add("DataType", typeof(Type));
            schema.Columns.Add("IsLong", typeof(bool));
            schema.Columns.Add("ColumnSize", typeof(int));
            var row = schema.Rows.Add(columnType == null ? (object)DBNull.Value : columnType, false, 8016);
            DataType type = 0;
            int length = 0, precision = 0, scale = 0, codePage = 0;

            Common.GetDtsTypeFromDataRecord(row, false, ref type, ref length, ref precision, ref scale, ref codePage);

            Assert.Equal(DataType.DT_NTEXT, type);
        }
    }
}
