using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using GarbeNix.TaskFactory.CompositeFilterExtensions;
using GarbeNix.TaskFactory.DelimitedFileReader;
using GarbeNix.TaskFactory.FileGateway;
using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;
using GarbeNix.TaskFactory.FileGateway.FileGateways;
using GarbeNix.TaskFactory.FileGateway.FileProperties;
using GarbeNix.TaskFactory.FileGateway.FileReaderSettings;
using GarbeNix.TaskFactory.FileGateway.OutputReceivers;
using Telerik.Windows.Data;
using Xunit;

namespace GarbeNix.TaskFactory.Tests
{
    public class FileGatewayTests : IDisposable
    {
        private readonly string _file = Path.GetTempFileName();

        public void Dispose()
        {
            File.Delete(_file);
        }

        private static string Settings()
        {
            var stream = new MemoryStream();
            new XmlSerializer(typeof(CsvFileReaderSettings)).Serialize(new XmlTextWriter(stream, Encoding.UTF8), new CsvFileReaderSettings());
            return new UTF8Encoding().GetString(stream.ToArray());
        }

        private static string Rules<T>(string member, FilterOperator op, object value)
        {
            var filters = new CompositeFilterDescriptorCollection { new FilterDescriptor(member, op, value) };
            return filters.GetXDocument<T>().ToString();
        }

        private static CsvColumnDefinition[] Columns()
        {
            return new[]
            {
                new CsvColumnDefinition { Name = "Name", Type = ColumnType.String, Index = 0 },
                new CsvColumnDefinition { Name = "Amount", Type = ColumnType.Int32, Index = 1 },
            };
        }

        private class Receiver : IOutputReceiver
        {
            public readonly List<ICollection<KeyValuePair<string, object>>> Valid = new List<ICollection<KeyValuePair<string, object>>>();
            public readonly List<ICollection<KeyValuePair<string, object>>> Invalid = new List<ICollection<KeyValuePair<string, object>>>();
            public void ReceiveValidRow(ICollection<KeyValuePair<string, object>> row) { Valid.Add(row); }
            public void ReceiveInvalidRow(ICollection<KeyValuePair<string, object>> row) { Invalid.Add(row); }
            public void Close() { }
        }

        private static object Value(ICollection<KeyValuePair<string, object>> row, string key)
        {
            return row.First(p => p.Key == key).Value;
        }

        [Fact]
        public void CsvFileGateway_SplitsRowsByTheRowValidationRules()
        {
            File.WriteAllText(_file, "Name,Amount\r\n\"Smith, Jo\",25\r\nLee,5\r\n");
            var gateway = new CsvFileGateway(_file, Columns(), Settings(),
                Rules<DynamicCollectionWrapper<string, object>>("Amount", FilterOperator.IsGreaterThan, 10));
            var receiver = new Receiver();

            gateway.ValidateRows(receiver);

            Assert.Single(receiver.Valid);
            Assert.Equal("Smith, Jo", Value(receiver.Valid[0], "Name"));
            Assert.Equal(25, Value(receiver.Valid[0], "Amount"));
            Assert.Single(receiver.Invalid);
            Assert.Equal("Lee", Value(receiver.Invalid[0], "Name"));
        }

        [Fact]
        public void CsvFileGateway_WithoutReceiver_ThrowsWithTheFailingRow()
        {
            File.WriteAllText(_file, "Name,Amount\r\nAnn,30\r\nBob,2\r\nCy,40\r\n");
            var gateway = new CsvFileGateway(_file, Columns(), Settings(),
                Rules<DynamicCollectionWrapper<string, object>>("Amount", FilterOperator.IsGreaterThan, 10));

            var error = Assert.Throws<RowValidationFailedException>(() => gateway.ValidateRows());

            Assert.Equal("Bob", Value(error.RowOfData, "Name"));
        }

        [Fact]
        public void FilePropertiesValidator_ChecksTheNumberOfRows()
        {
            File.WriteAllText(_file, "Name,Amount\r\nAnn,30\r\nBob,2\r\n");
            var passRules = Rules<FilePropertiesBase>("NumberOfRows", FilterOperator.IsEqualTo, 2L);
            var failRules = Rules<FilePropertiesBase>("NumberOfRows", FilterOperator.IsGreaterThan, 2L);
            var properties = FileGatewayFactory.GetFileProperties(FileType.Csv, _file, Settings(), passRules);
            properties.LoadProperties();

            Assert.Equal(2, properties.HeaderColumnsCount);
            Assert.True(new FilePropertiesValidator(passRules).ValidateFile(properties));
            Assert.False(new FilePropertiesValidator(failRules).ValidateFile(properties));
        }

        [Fact]
        public void FilePropertiesValidator_AppliesAContainsRuleToTheFileProperties()
        {
            File.WriteAllText(_file, "Name,Amount\r\nAnn,30\r\n");
            var rules = Rules<FilePropertiesBase>("HeaderColumnsCount", FilterOperator.Contains, "2");
            var properties = FileGatewayFactory.GetFileProperties(FileType.Csv, _file, Settings(), rules);
            properties.LoadProperties();

            Assert.True(new FilePropertiesValidator(rules).ValidateFile(properties));
        }

        [Fact]
        public void DelimitedReader_ReportsAMalformedLineWithItsIndexAndData()
        {
            var reader = new DelimitedReader(new StringReader("a,b\n\"x\",1\n\"y\"z,2\n"), true, ',', '\n', '"');

            Assert.True(reader.ReadNextRecord());
            Assert.Equal("x", reader["a"]);
            var error = Assert.Throws<MalformedDelimitedException>(() => reader.ReadNextRecord());

            Assert.Equal(1, error.CurrentRecordIndex);
            Assert.Equal(0, error.CurrentFieldIndex);
            Assert.Equal("\"y\"z,2", error.RawData);
        }
    }
}
