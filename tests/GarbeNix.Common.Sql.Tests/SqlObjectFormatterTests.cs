using System;
using Xunit;

namespace GarbeNix.Common.Sql.Tests
{
    public class SqlObjectFormatterTests
    {
        [Fact]
        public void DateTimeOffsetLiteralIsIsoWithFractionalSeconds()
        {
            var value = new DateTimeOffset(2024, 1, 2, 3, 4, 5, 678, TimeSpan.FromHours(1));

            Assert.Equal("'2024-01-02T03:04:05.6780000+01:00'", SqlObjectFormatter.GetFormattedSql(value, "datetimeoffset", false));
        }
    }
}
