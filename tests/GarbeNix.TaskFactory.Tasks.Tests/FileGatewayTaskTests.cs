using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using GarbeNix.TaskFactory.CompositeFilterExtensions;
using GarbeNix.TaskFactory.FileGateway;
using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;
using GarbeNix.TaskFactory.FileGateway.FileReaderSettings;
using GarbeNix.TaskFactory.Tasks.FileGateway;
using Microsoft.SqlServer.Dts.Runtime;
using Telerik.Windows.Data;
using Xunit;

namespace GarbeNix.TaskFactory.Tasks.Tests
{
    /// <summary>
    /// Runs the File Gateway task through Execute; the licence check sits in Validate, so the tests start behind it.
    /// </summary>
    public class FileGatewayTaskTests : IDisposable
    {
        private readonly string _folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;

        public void Dispose()
        {
            Directory.Delete(_folder, true);
        }

        internal class Events : IDTSComponentEvents
        {
            public readonly List<string> Errors = new List<string>();
            public bool FireError(int errorCode, string subComponent, string description, string helpFile, int helpContext) { Errors.Add(subComponent + ": " + description); return false; }
            public void FireWarning(int warningCode, string subComponent, string description, string helpFile, int helpContext) { }
            public void FireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool fireAgain) { }
            public void FireProgress(string progressDescription, int percentComplete, int progressCountLow, int progressCountHigh, string subComponent, ref bool fireAgain) { }
            public void FireCustomEvent(string eventName, string eventText, ref object[] arguments, string subComponent, ref bool fireAgain) { }
            public bool FireQueryCancel() { return false; }
            public void FireBreakpointHit(BreakpointTarget breakpointTarget) { }
        }

        private FileGatewayTask Task(string content, string propertyRules = null)
        {
            var file = Path.Combine(_folder, "input.csv");
            File.WriteAllText(file, content);
            var settings = new MemoryStream();
            new XmlSerializer(typeof(CsvFileReaderSettings)).Serialize(new XmlTextWriter(settings, Encoding.UTF8), new CsvFileReaderSettings());
            var rows = new CompositeFilterDescriptorCollection { new FilterDescriptor("Amount", FilterOperator.IsGreaterThan, 10) };
            return new FileGatewayTask
            {
                SourceFilePath = file,
                FileType = FileType.Csv,
                FileReaderSettings = new UTF8Encoding().GetString(settings.ToArray()),
                SourceFileColumnDefinitions = ListToXmlSerializer.SerializeListObject(new List<CsvColumnDefinition>
                {
                    new CsvColumnDefinition { Name = "Name", Type = ColumnType.String, Index = 0 },
                    new CsvColumnDefinition { Name = "Amount", Type = ColumnType.Int32, Index = 1 },
                }),
                RowValidationRules = rows.GetXDocument<DynamicCollectionWrapper<string, object>>().ToString(),
                FilePropertiesValidationRules = propertyRules,
            };
        }

        [Fact]
        public void Execute_ValidFile_Succeeds_AndABadRowFailsWithItsData()
        {
            var events = new Events();
            Assert.Equal(DTSExecResult.Success, Task("Name,Amount\r\nAnn,30\r\nCy,40\r\n").Execute(null, null, events, null, null));
            Assert.Empty(events.Errors);

            Assert.Equal(DTSExecResult.Failure, Task("Name,Amount\r\nAnn,30\r\nBob,2\r\n").Execute(null, null, events, null, null));
            Assert.Equal("File Validation Failed: Row of data: Name=Bob,Amount=2", Assert.Single(events.Errors));
        }

        [Fact]
        public void Execute_FilePropertiesFail_ReportsBeforeReadingRows()
        {
            var events = new Events();
            var rules = new CompositeFilterDescriptorCollection { new FilterDescriptor("NumberOfRows", FilterOperator.IsGreaterThan, 5L) };

            var result = Task("Name,Amount\r\nBob,2\r\n", rules.GetXDocument<GarbeNix.TaskFactory.FileGateway.FileProperties.FilePropertiesBase>().ToString())
                .Execute(null, null, events, null, null);

            Assert.Equal(DTSExecResult.Failure, result);
            Assert.StartsWith("File Validation Failed When Checking File Properties", Assert.Single(events.Errors));
        }
    }
}
