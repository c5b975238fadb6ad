using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using GarbeNix.Common.FileHandling;
using Xunit;

namespace GarbeNix.Common.FileHandling.Tests
{
    public class FlatFileDataReaderTests
    {
        private static DelimitedFileInformation PeopleFormat()
        {
            return new DelimitedFileInformation(',', '"', true, 1, 0, new[]
            {
                new FlatFileColumn("Name", new[] { typeof(string) }),
                new FlatFileColumn("Age", new[] { typeof(int), typeof(string) })
            });
        }

        [Fact]
        public void DelimitedFileIsReadWithItsColumnsAndValues()
        {
            var path = Path.GetTempFileName();
            try
            {
                File.WriteAllText(path, "exported today\r\nName,Age\r\n\"Smith, \"\"J\"\"\",42\r\nJones,7\r\n");
                using (var reader = new FlatFileDataReader(() => new StreamReader(path), PeopleFormat(), CultureInfo.InvariantCulture, Encoding.UTF8, false))
                {
                    Assert.Equal(2, reader.FieldCount);
                    Assert.Equal(1, reader.GetOrdinal("age"));
                    Assert.True(reader.Read());
                    Assert.Equal("Smith, \"J\"", reader.GetString(0));
                    Assert.Equal(42, reader.GetInt32(1));
                    Assert.True(reader.Read());
                    Assert.Equal("Jones", reader["Name"]);
                    Assert.Equal(7, reader.GetValue(1));
                    Assert.False(reader.Read());
                }
            }
            finally
            {
                File.Delete(path);
            }
        }

        [Fact]
        public void FixedWidthFileIsDetectedAndRead()
        {
            const string content = "Code Amount Day       \nA1     12.5 2020-01-31\nB22   -3    2021-12-01\n";
            var spec = new FlatFileProbeSpecification(null, 0, 100, FlatFileType.FixedWidthWithLineBreaks);

            var info = FixedWidthFileInformationFactory.CreateFromContent(content, spec, new[] { 5, 7, 10 });

            Assert.True(info.HasHeaders);
            Assert.Equal(new[] { "Code", "Amount", "Day" }, info.Columns.Select(x => x.ColumnName));
            Assert.Equal(new[] { typeof(string), typeof(decimal), typeof(DateTime) }, info.Columns.Select(x => x.SelectedType));
            Assert.Equal(new[] { 5, 7, 10 }, info.Columns.Select(x => x.Width));

            using (var reader = new FlatFileDataReader(() => new StringReader(content), info, CultureInfo.InvariantCulture, Encoding.UTF8, false))
            {
                Assert.True(reader.Read());
                Assert.Equal("A1", reader.GetString(0));
                Assert.Equal(12.5m, reader.GetDecimal(1));
                Assert.True(reader.Read());
                Assert.Equal(-3m, reader.GetDecimal(1));
                Assert.Equal(new DateTime(2021, 12, 1), reader.GetDateTime(2));
                Assert.False(reader.Read());
            }
        }

        [Fact]
        public void MalformedValueGivesTheConversionError()
        {
            const string content = "skipped\r\nName,Age\r\nSmith,forty\r\n";
            using (var reader = new FlatFileDataReader(() => new StringReader(content), PeopleFormat(), CultureInfo.InvariantCulture, Encoding.UTF8, false))
            {
                Assert.True(reader.Read());
                var error = Assert.Throws<FormatException>(() => reader.GetValue(1));
                Assert.Equal("Error while trying to convert value 'forty' to type 'System.Int32' for column 'Age'", error.Message);
            }
        }
    }
}
