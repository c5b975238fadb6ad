using System;
using GarbeNix.TaskFactory.Components.Sources.Excel;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    /// <summary>How the Excel source writes a date cell as text in Formatted output.</summary>
    public class ExcelDateFormatterTests
    {
        private static readonly DateTime Afternoon = new DateTime(2020, 3, 4, 14, 30, 15);

        [Fact]
        public void TimeFormatsWithoutAmPmShowTheAfternoonIn24Hours()
        {
            Assert.Equal("14:30", ExcelDateFormatter.Format(20, Afternoon, "h:mm"));
            Assert.Equal("14:30:15", ExcelDateFormatter.Format(21, Afternoon, "h:mm:ss"));
            Assert.Equal("3/4/2020 14:30", ExcelDateFormatter.Format(22, Afternoon, "m/d/yyyy h:mm"));
            Assert.Equal("2020-03-04 14:30", ExcelDateFormatter.Format(164, Afternoon, "yyyy-mm-dd hh:mm"));
            Assert.Equal("02:30 PM", ExcelDateFormatter.Format(165, Afternoon, "hh:mm AM/PM"));
        }
    }
}
