using System.Collections.Generic;
using GarbeNix.TaskFactory.Components.Sources.FileGateway;
using GarbeNix.TaskFactory.FileGateway;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    /// <summary>The File Gateway source's writer of file rows into its outputs.</summary>
    public class BufferOutputReceiverTests
    {
        private static (BufferOutputReceiver Receiver, IDTSBuffer100 Rows) Receiver(DTSRowDisposition invalidDisposition)
        {
            var h = new Harness(typeof(FileGatewaySource));
            var name = h.AddOutputColumn(0, "Name", DataType.DT_WSTR, 20);
            var outputs = h.Component.OutputCollection;
            var rows = h.Pipe.BufferManager.CreateBuffer(outputs[0].Buffer, h.Component);
            var receiver = new BufferOutputReceiver(new PipelineBufferWrapper(new PipelineBuffer(rows, PipelineBufferMode.Output)), null, null, -1,
                outputs[2].ID, DTSRowDisposition.RD_FailComponent, invalidDisposition,
                new[] { new ColumnInfo(name.ID, name.Name, 0, name.DataType, name.LineageID) });
            return (receiver, rows);
        }

        private static List<KeyValuePair<string, object>> Row(string name) =>
            new List<KeyValuePair<string, object>> { new KeyValuePair<string, object>("Name", name) };

        [Fact]
        public void AnEmptyTextFieldStaysEmptyText()
        {
            var (receiver, rows) = Receiver(DTSRowDisposition.RD_RedirectRow);
            receiver.ReceiveValidRow(Row(string.Empty));
            Assert.Equal(1, rows.RowCount);
            Assert.Equal(string.Empty, rows.GetValue(0, 0));
        }

        [Fact]
        public void AnsiTextAndBinaryColumnsGetTheirOwnBytes()
        {
            var h = new Harness(typeof(FileGatewaySource));
            var notes = h.AddOutputColumn(0, "Notes", DataType.DT_TEXT, 0);
            notes.SetDataTypeProperties(DataType.DT_TEXT, 0, 0, 0, 1252);
            var image = h.AddOutputColumn(0, "Image", DataType.DT_IMAGE, 0);
            var rows = h.Pipe.BufferManager.CreateBuffer(h.Component.OutputCollection[0].Buffer, h.Component);
            var receiver = new BufferOutputReceiver(new PipelineBufferWrapper(new PipelineBuffer(rows, PipelineBufferMode.Output)), null, null, -1,
                0, DTSRowDisposition.RD_FailComponent, DTSRowDisposition.RD_FailComponent,
                new[] { new ColumnInfo(notes.ID, notes.Name, 0, notes.DataType, notes.LineageID), new ColumnInfo(image.ID, image.Name, 1, image.DataType, image.LineageID) });

            receiver.ReceiveValidRow(new List<KeyValuePair<string, object>> { new KeyValuePair<string, object>("Notes", "caf\u00e9"), new KeyValuePair<string, object>("Image", "AQI=") });

            Assert.Equal(System.Text.Encoding.GetEncoding(1252).GetBytes("caf\u00e9"), (byte[])rows.GetValue(0, 0));
            Assert.Equal(new byte[] { 1, 2 }, (byte[])rows.GetValue(0, 1));
        }

        [Fact]
        public void AnInvalidRowFailsTheComponentWhenItsDispositionSaysSo()
        {
            var (receiver, rows) = Receiver(DTSRowDisposition.RD_FailComponent);
            Assert.Throws<RowValidationFailedException>(() => receiver.ReceiveInvalidRow(Row("Lee")));
            Assert.Equal(0, rows.RowCount);
        }
    }
}
