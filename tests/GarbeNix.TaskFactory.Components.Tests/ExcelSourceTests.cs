using System.IO;
using System.Text;
using GarbeNix.TaskFactory.Components.Destinations.Excel;
using GarbeNix.TaskFactory.Components.Sources.Excel;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class ExcelSourceTests
    {
        /// <summary>Writes the rows to a new workbook with the Excel destination, then reads the sheet back into the given columns.</summary>
        private static (IDTSBuffer100 Rows, IDTSBuffer100 Errors) ReadBack(string path, string value, (string Name, DataType Type, int Length, int CodePage) column,
            DTSRowDisposition disposition = DTSRowDisposition.RD_FailComponent)
        {
            var destination = new Harness(typeof(ExcelDestination));
            destination.Attach(0, ("Value", DataType.DT_WSTR, 2000));
            destination.SetProperty("Worksheet Name", "Data");
            destination.SetProperty("Create Table", false);
            destination.UseFile("EXCELCONNECTION", path);
            destination.Wrapper.AcquireConnections(null);
            destination.Wrapper.PreExecute();
            destination.Send(0, new object[] { value });

            var source = new Harness(typeof(ExcelSource));
            source.SetProperty("Worksheet Name", "Data");
            source.UseFile("EXCELCONNECTION", path);
            var output = source.Component.OutputCollection[0];
            output.ErrorRowDisposition = disposition;
            var external = output.ExternalMetadataColumnCollection.New();
            external.Name = column.Name;
            var index = external.CustomPropertyCollection.New();
            index.Name = "Index";
            index.Value = 1;
            var outputColumn = output.OutputColumnCollection.New();
            outputColumn.Name = column.Name;
            outputColumn.SetDataTypeProperties(column.Type, column.Length, 0, 0, column.CodePage);
            outputColumn.ExternalMetadataColumnID = external.ID;
            source.Wrapper.AcquireConnections(null);
            source.Wrapper.PreExecute();
            var outputs = source.Component.OutputCollection;
            var rows = source.Pipe.BufferManager.CreateBuffer(outputs[0].Buffer, source.Component);
            var errors = source.Pipe.BufferManager.CreateBuffer(outputs[1].Buffer, source.Component);
            source.Wrapper.PrimeOutput(2, new[] { outputs[0].ID, outputs[1].ID }, new[] { rows, errors });
            source.Wrapper.PostExecute();
            return (rows, errors);
        }

        [Fact]
        public void ANonUnicodeTextBlobHoldsTheTextInItsCodePage()
        {
            var path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xlsx");
            try
            {
                var (rows, _) = ReadBack(path, "caf\u00e9 notes", ("Notes", DataType.DT_TEXT, 0, 1252));
                Assert.Equal(1, rows.RowCount);
                Assert.Equal(Encoding.GetEncoding(1252).GetBytes("caf\u00e9 notes"), (byte[])rows.GetValue(0, 0));
            }
            finally
            {
                File.Delete(path);
            }
        }

        [Fact]
        public void ARowWithALongFailingCellIsRedirected()
        {
            var path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xlsx");
            try
            {
                var (rows, errors) = ReadBack(path, new string('x', 1500), ("Amount", DataType.DT_I4, 0, 0), DTSRowDisposition.RD_RedirectRow);
                Assert.Equal(0, rows.RowCount);
                Assert.Equal(1, errors.RowCount);
                Assert.StartsWith("Error '", (string)errors.GetValue(0, 0));
                Assert.Equal(1024, ((string)errors.GetValue(0, 0)).Length);
            }
            finally
            {
                File.Delete(path);
            }
        }
    }
}
