using System.IO;
using System.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using GarbeNix.TaskFactory.Components.Destinations.Excel;
using GarbeNix.TaskFactory.Components.Sources.Excel;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class ExcelTests
    {
        [Fact]
        public void RowsWrittenToAWorkbookAreReadBack()
        {
            var path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xlsx");
            try
            {
                var destination = new Harness(typeof(ExcelDestination));
                destination.Attach(0, ("Id", DataType.DT_I4, 0), ("Name", DataType.DT_WSTR, 50));
                destination.SetProperty("Worksheet Name", "Data");
                destination.SetProperty("Create Table", false);
                destination.UseFile("EXCELCONNECTION", path);
                destination.Wrapper.AcquireConnections(null);
                destination.Wrapper.PreExecute();
                destination.Send(0, new object[] { 1, "alpha" }, new object[] { 2, "beta" });
                Assert.True(File.Exists(path));

                var source = new Harness(typeof(ExcelSource));
                source.SetProperty("Worksheet Name", "Data");
                source.UseFile("EXCELCONNECTION", path);
                AddColumn(source, "Id", DataType.DT_I4, 0, 1);
                AddColumn(source, "Name", DataType.DT_WSTR, 50, 2);
                source.Wrapper.AcquireConnections(null);
                source.Wrapper.PreExecute();
                var rows = source.Pipe.BufferManager.CreateBuffer(source.Component.OutputCollection[0].Buffer, source.Component);
                var errors = source.Pipe.BufferManager.CreateBuffer(source.Component.OutputCollection[1].Buffer, source.Component);
                source.Wrapper.PrimeOutput(2, new[] { source.Component.OutputCollection[0].ID, source.Component.OutputCollection[1].ID }, new[] { rows, errors });
                source.Wrapper.PostExecute();

                Assert.True(rows.EndOfRowset);
                Assert.Equal(2, rows.RowCount);
                Assert.Equal(1, rows.GetValue(0, 0));
                Assert.Equal("alpha", rows.GetValue(0, 1));
                Assert.Equal(2, rows.GetValue(1, 0));
                Assert.Equal("beta", rows.GetValue(1, 1));
                Assert.Equal(0, errors.RowCount);
            }
            finally
            {
                File.Delete(path);
            }
        }

        /// <summary>The header row holds A1 and C1 only; column B is blank and not stored, and the range ends at column 2.</summary>
        [Fact]
        public void AnUnstoredBlankHeaderCellCountsTowardsTheColumnEnd()
        {
            var path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xlsx");
            try
            {
                using (var document = SpreadsheetDocument.Create(path, SpreadsheetDocumentType.Workbook))
                {
                    var workbook = document.AddWorkbookPart();
                    workbook.Workbook = new Workbook();
                    var worksheet = workbook.AddNewPart<WorksheetPart>();
                    worksheet.Worksheet = new Worksheet(new SheetData(new Row(
                        new Cell { CellReference = "A1", DataType = CellValues.String, CellValue = new CellValue("Id") },
                        new Cell { CellReference = "C1", DataType = CellValues.String, CellValue = new CellValue("City") }) { RowIndex = 1 }));
                    workbook.Workbook.AppendChild(new Sheets(new Sheet { Id = workbook.GetIdOfPart(worksheet), SheetId = 1, Name = "Data" }));
                }

                var reader = new ExcelMetadataReader(path);
                try
                {
                    var headers = reader.GetHeaders("Data", new ExcelRangeSettings { RowStart = 1, ColumnStart = 1, ColumnEnd = 2 }, true);
                    Assert.Equal(new[] { "Id" }, headers.Select(h => h.Name));
                }
                finally
                {
                    reader.Close();
                }
            }
            finally
            {
                File.Delete(path);
            }
        }

        /// <summary>An output column tied to an external column whose "Index" is its worksheet column number, as the editor saves it.</summary>
        private static void AddColumn(Harness source, string name, DataType type, int length, int index)
        {
            var output = source.Component.OutputCollection[0];
            var external = output.ExternalMetadataColumnCollection.New();
            external.Name = name;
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
