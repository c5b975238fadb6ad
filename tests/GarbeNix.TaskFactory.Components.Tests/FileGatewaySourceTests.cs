using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using GarbeNix.TaskFactory.CompositeFilterExtensions;
using GarbeNix.TaskFactory.Components.Sources.FileGateway;
using GarbeNix.TaskFactory.FileGateway;
using GarbeNix.TaskFactory.FileGateway.FileReaderSettings;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Telerik.Windows.Data;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class FileGatewaySourceTests
    {
        [Fact]
        public void RowsGoToTheValidInvalidAndErrorOutputs()
        {
            var file = Path.GetTempFileName();
            File.WriteAllText(file, "Name,Amount\r\nSmith,25\r\nLee,5\r\nRobertson,40\r\n");
            try
            {
                var h = Source(file);
                h.Component.OutputCollection[0].ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow;
                foreach (var output in new[] { 0, 1 })
                {
                    AddColumn(h, output, "Name", DataType.DT_WSTR, 6, 0);
                    AddColumn(h, output, "Amount", DataType.DT_I4, 0, 1);
                }

                h.Wrapper.PreExecute();
                var outputs = h.Component.OutputCollection;
                var buffers = new[] { 0, 1, 2 }.Select(i => h.Pipe.BufferManager.CreateBuffer(outputs[i].Buffer, h.Component)).ToArray();
                h.Wrapper.PrimeOutput(3, new[] { outputs[0].ID, outputs[1].ID, outputs[2].ID }, buffers);

                Assert.Equal(1, buffers[0].RowCount);
                Assert.Equal("Smith", buffers[0].GetValue(0, 0));
                Assert.Equal(25, buffers[0].GetValue(0, 1));
                Assert.Equal(1, buffers[1].RowCount);
                Assert.Equal("Lee", buffers[1].GetValue(0, 0));
                Assert.Equal(1, buffers[2].RowCount);
                Assert.Equal("Column 'Name' could not fit data into buffer. Value was 'Robertson'", buffers[2].GetValue(0, 0));
                Assert.True(buffers[0].EndOfRowset && buffers[1].EndOfRowset && buffers[2].EndOfRowset);
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void ColumnsAddedInTheDesignerAreReadFromTheirPositions()
        {
            var file = Path.GetTempFileName();
            File.WriteAllText(file, "Name,Amount\r\nSmith,25\r\nLee,40\r\n");
            try
            {
                var h = Source(file);
                var outputs = h.Component.OutputCollection;
                foreach (var name in new[] { "Name", "Amount" })
                {
                    // The advanced editor adds a column pair, then renames it and sets its type.
                    var external = h.Wrapper.InsertExternalMetadataColumnAt(outputs[0].ID, 0, name, string.Empty);
                    external.Name = name;
                    var column = outputs[0].OutputColumnCollection[outputs[0].OutputColumnCollection.Count - 1];
                    column.Name = name;
                    if (name == "Amount")
                    {
                        external.DataType = DataType.DT_I4;
                        column.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0);
                    }
                }

                h.Wrapper.PreExecute();
                var buffers = new[] { 0, 1, 2 }.Select(i => h.Pipe.BufferManager.CreateBuffer(outputs[i].Buffer, h.Component)).ToArray();
                h.Wrapper.PrimeOutput(3, new[] { outputs[0].ID, outputs[1].ID, outputs[2].ID }, buffers);

                Assert.Equal(2, buffers[0].RowCount);
                Assert.Equal("Smith", buffers[0].GetValue(0, 0));
                Assert.Equal(25, buffers[0].GetValue(0, 1));
                Assert.Equal("Lee", buffers[0].GetValue(1, 0));
                Assert.Equal(40, buffers[0].GetValue(1, 1));
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void UnsignedColumnsTakeValuesAboveTheSignedRange()
        {
            var file = Path.GetTempFileName();
            File.WriteAllText(file, "Amount,Big,Huge\r\n40000,3000000000,18446744073709551615\r\n");
            try
            {
                var h = Source(file);
                foreach (var output in new[] { 0, 1 })
                {
                    AddColumn(h, output, "Amount", DataType.DT_UI2, 0, 0);
                    AddColumn(h, output, "Big", DataType.DT_UI4, 0, 1);
                    AddColumn(h, output, "Huge", DataType.DT_UI8, 0, 2);
                }

                h.Wrapper.PreExecute();
                var outputs = h.Component.OutputCollection;
                var buffers = new[] { 0, 1, 2 }.Select(i => h.Pipe.BufferManager.CreateBuffer(outputs[i].Buffer, h.Component)).ToArray();
                h.Wrapper.PrimeOutput(3, new[] { outputs[0].ID, outputs[1].ID, outputs[2].ID }, buffers);

                Assert.Equal(1, buffers[0].RowCount);
                Assert.Equal((ushort)40000, buffers[0].GetValue(0, 0));
                Assert.Equal(3000000000u, buffers[0].GetValue(0, 1));
                Assert.Equal(ulong.MaxValue, buffers[0].GetValue(0, 2));
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void DecimalColumnsKeepEveryDigit()
        {
            var file = Path.GetTempFileName();
            File.WriteAllText(file, "Amount\r\n1234567890.123456789\r\n");
            try
            {
                var h = Source(file);
                foreach (var output in new[] { 0, 1 })
                    AddColumn(h, output, "Amount", DataType.DT_DECIMAL, 0, 0);

                h.Wrapper.PreExecute();
                var outputs = h.Component.OutputCollection;
                var buffers = new[] { 0, 1, 2 }.Select(i => h.Pipe.BufferManager.CreateBuffer(outputs[i].Buffer, h.Component)).ToArray();
                h.Wrapper.PrimeOutput(3, new[] { outputs[0].ID, outputs[1].ID, outputs[2].ID }, buffers);

                Assert.Equal(1234567890.123456789m, buffers[0].GetValue(0, 0));
            }
            finally
            {
                File.Delete(file);
            }
        }

        /// <summary>An output column with its external column, whose "Index" is the column's position in the file.</summary>
        /// <summary>A File Gateway source reading the CSV file with default settings; rows with Amount above 10 are valid.</summary>
        private static Harness Source(string file)
        {
            var h = new Harness(typeof(FileGatewaySource));
            h.SetProperty("Source File", file);
            var stream = new MemoryStream();
            new XmlSerializer(typeof(CsvFileReaderSettings)).Serialize(new XmlTextWriter(stream, Encoding.UTF8), new CsvFileReaderSettings());
            h.SetProperty("File Reader Settings", new UTF8Encoding().GetString(stream.ToArray()));
            h.SetProperty("Row Validation Rules", new CompositeFilterDescriptorCollection { new FilterDescriptor("Amount", FilterOperator.IsGreaterThan, 10) }
                .GetXDocument<DynamicCollectionWrapper<string, object>>().ToString());
            return h;
        }

        private static void AddColumn(Harness h, int outputIndex, string name, DataType type, int length, int index)
        {
            var output = h.Component.OutputCollection[outputIndex];
            var external = output.ExternalMetadataColumnCollection.New();
            external.Name = name;
            external.DataType = type;
            external.Length = length;
            var indexProperty = external.CustomPropertyCollection.New();
            indexProperty.Name = "Index";
            indexProperty.Value = index;
            var column = output.OutputColumnCollection.New();
            column.Name = name;
            column.SetDataTypeProperties(type, length, 0, 0, 0);
            column.ExternalMetadataColumnID = external.ID;
        }
    }
}
