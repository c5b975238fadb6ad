using System.Globalization;
using System.Threading;
using GarbeNix.Common.Sql.DataGrid;
using GarbeNix.Common.Sql.DataGrid.Formatting;
using GarbeNix.Common.Sql.DataGrid.Formatting.DataFormats;
using Xunit;

namespace GarbeNix.Common.Sql.Tests
{
    public class ObjectFormatterTests
    {
        [Fact]
        public void NormalFloatFormatKeepsTheExponentDigits()
        {
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            try
            {
                var formats = new CacheableRowItemProperties { FloatFormat = DataFormatFloat.Normal };

                Assert.Equal("1.5E+20", ObjectFormatter.GetFormattedString(1.5e20, formats, "float"));
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }
    }
}
