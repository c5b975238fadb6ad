using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Threading;
using GarbeNix.TaskFactory.Components.Destinations.AzureMLStorage;
using GarbeNix.TaskFactory.Components.Destinations.AzureMLStorage.Writers;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class BufferToCsvWriterTests
    {
        [Fact]
        public void QuotesInsideTextAreDoubled()
        {
            Assert.Equal("\"say \"\"hi\"\"\",1.5", WriteRow("say \"hi\"", 1.5).TrimEnd());
        }

        [Fact]
        public void NumbersKeepThePointWhateverTheCulture()
        {
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                Assert.Equal("\"alpha\",1.5", WriteRow("alpha", 1.5).TrimEnd());
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        /// <summary>One row of a text and a double column, as the Azure ML destination writes it.</summary>
        private static string WriteRow(string name, double price)
        {
            var h = new Harness(typeof(AzureMLStorageDestination));
            h.Attach(0, ("Name", DataType.DT_WSTR, 50), ("Price", DataType.DT_R8, 0));
            var buffer = h.Pipe.BufferManager.CreateBuffer(h.Component.InputCollection[0].Buffer, h.Component);
            int index = buffer.AddRow();
            buffer.SetValue(index, 0, name);
            buffer.SetValue(index, 1, price);
            var columns = new List<ColumnInfo>
            {
                new ColumnInfo(1, "Name", 0, DataType.DT_WSTR, 1) { SortKeyPosition = 0 },
                new ColumnInfo(2, "Price", 1, DataType.DT_R8, 2) { SortKeyPosition = 1 },
            };
            var bytes = new BufferToCsvWriter(columns, false).Write(new PipelineBufferWrapper(new PipelineBuffer(buffer, PipelineBufferMode.Input)));
            return Encoding.UTF8.GetString(bytes);
        }
    }
}
