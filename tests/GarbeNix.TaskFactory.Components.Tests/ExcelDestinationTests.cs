using System;
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using GarbeNix.TaskFactory.Components.Destinations.Excel;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class ExcelDestinationTests
    {
        [Fact]
        public void RowsOfTheBufferThatEndsTheRowsetAreWritten()
        {
            var path = NewPath();
            var h = Destination(path, ("Id", DataType.DT_I4, 0), ("Name", DataType.DT_WSTR, 50));
            h.Wrapper.PreExecute();
            var input = h.Component.InputCollection[0];
            var buffer = h.Pipe.BufferManager.CreateBuffer(input.Buffer, h.Component);
            foreach (var row in new[] { new object[] { 1, "alpha" }, new object[] { 2, "beta" } })
            {
                int index = buffer.AddRow();
                for (int i = 0; i < row.Length; i++) buffer.SetValue(index, i, row[i]);
            }
            buffer.SetEndOfRowset();
            h.Wrapper.ProcessInput(input.ID, buffer);

            var sheet = ReadSheet(path);
            Assert.Equal(new[] { "Id Name", "1 alpha", "2 beta" }, sheet.Worksheet.Descendants<Row>().Select(RowText));
        }

        [Fact]
        public void AppendedRowsFollowTheLastExistingRowWhenRowsHaveGaps()
        {
            var path = NewPath();
            CreateWorkbook(path, false);
            var h = Destination(path, ("Name", DataType.DT_WSTR, 50));
            h.SetProperty("Existing Data Option", (int)ExistingDataOption.Append);
            h.Wrapper.PreExecute();
            h.Send(0, new object[] { "alpha" });

            var sheet = ReadSheet(path);
            Assert.Equal(new uint[] { 1, 3, 4, 5 }, sheet.Worksheet.Descendants<Row>().Select(r => r.RowIndex.Value));
        }

        [Fact]
        public void TableOfAppendedRowsStartsAtTheirHeader()
        {
            var path = NewPath();
            CreateWorkbook(path, false);
            var h = Destination(path, ("Name", DataType.DT_WSTR, 50));
            h.SetProperty("Existing Data Option", (int)ExistingDataOption.Append);
            h.SetProperty("Create Table", true);
            h.SetProperty("Table Name", "Sales");
            h.Wrapper.PreExecute();
            h.Send(0, new object[] { "alpha" });

            var sheet = ReadSheet(path);
            var table = sheet.TableDefinitionParts.Single();
            Assert.Equal("A4:A5", table.Table.Reference.Value);
            Assert.Equal(sheet.GetIdOfPart(table), sheet.Worksheet.Descendants<TablePart>().Single().Id.Value);
        }

        [Fact]
        public void HyperlinksOfTheSheetKeepTheirTargets()
        {
            var path = NewPath();
            CreateWorkbook(path, true);
            var h = Destination(path, ("Name", DataType.DT_WSTR, 50));
            h.Wrapper.PreExecute();
            h.Send(0, new object[] { "alpha" });

            var sheet = ReadSheet(path);
            var link = sheet.Worksheet.Descendants<Hyperlink>().Single();
            Assert.Equal(new Uri("http://example.org/"), sheet.HyperlinkRelationships.Single(r => r.Id == link.Id).Uri);
        }

        private static string NewPath()
        {
            return Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xlsx");
        }

        /// <summary>An Excel destination, before PreExecute, writing the attached columns to the sheet "Data" of the file, header first, no table.</summary>
        private static Harness Destination(string path, params (string Name, DataType Type, int Length)[] columns)
        {
            var h = new Harness(typeof(ExcelDestination));
            h.Attach(0, columns);
            h.SetProperty("Worksheet Name", "Data");
            h.SetProperty("Create Table", false);
            h.UseFile("EXCELCONNECTION", path);
            h.Wrapper.AcquireConnections(null);
            return h;
        }

        /// <summary>A workbook whose sheet "Data" has rows 1 and 3 (row 2 blank), and optionally a hyperlink on A1.</summary>
        private static void CreateWorkbook(string path, bool withHyperlink)
        {
            using (var doc = SpreadsheetDocument.Create(path, DocumentFormat.OpenXml.SpreadsheetDocumentType.Workbook))
            {
                var workbook = doc.AddWorkbookPart();
                workbook.Workbook = new Workbook();
                var part = workbook.AddNewPart<WorksheetPart>();
                var worksheet = new Worksheet(new SheetData(
                    new Row(new Cell { CellReference = "A1", DataType = CellValues.String, CellValue = new CellValue("first") }) { RowIndex = 1 },
                    new Row(new Cell { CellReference = "A3", DataType = CellValues.String, CellValue = new CellValue("third") }) { RowIndex = 3 }));
                if (withHyperlink)
                {
                    var relationship = part.AddHyperlinkRelationship(new Uri("http://example.org/"), true);
                    worksheet.Append(new Hyperlinks(new Hyperlink { Reference = "A1", Id = relationship.Id }));
                }
                part.Worksheet = worksheet;
                workbook.Workbook.AppendChild(new Sheets(new Sheet { Id = workbook.GetIdOfPart(part), SheetId = 1, Name = "Data" }));
            }
        }

        private static WorksheetPart ReadSheet(string path)
        {
            var doc = SpreadsheetDocument.Open(new MemoryStream(File.ReadAllBytes(path)), false);
            File.Delete(path);
            var sheet = doc.WorkbookPart.Workbook.Descendants<Sheet>().Single(s => s.Name == "Data");
            return (WorksheetPart)doc.WorkbookPart.GetPartById(sheet.Id);
        }

        private static string RowText(Row row)
        {
            return string.Join(" ", row.Elements<Cell>().Select(c => c.CellValue.Text));
        }
    }
}
