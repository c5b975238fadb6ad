using System.IO;
using System.Linq;
using System.Text;
using GarbeNix.TaskFactory.Components.Sources.Hadoop;
using GarbeNix.TaskFactory.Components.Sources.Hadoop.FileProcessors;
using GarbeNix.TaskFactory.DelimitedFileReader;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    /// <summary>The Hadoop source's delimited reader, fed from a file as PrimeOutput feeds it from WebHDFS.</summary>
    public class DelimitedFileProcessorTests
    {
        /// <summary>Each column carries its field's packed data column index, as HadoopSource builds it.</summary>
        private static IDTSBuffer100 Process(string text, params (string Name, DataType Type, int Length, int Index)[] columns)
        {
            var h = new Harness(typeof(HadoopSource));
            var infos = columns.Select((c, i) =>
            {
                var column = h.AddOutputColumn(0, c.Name, c.Type, c.Length);
                return new ColumnInfo(c.Index, column.Name, i, column.DataType, column.LineageID);
            }).ToArray();
            var rows = h.Pipe.BufferManager.CreateBuffer(h.Component.OutputCollection[0].Buffer, h.Component);
            new DelimitedFileProcessor(infos, ',', '\n', '"', true)
                .ProcessFile(new MemoryStream(Encoding.UTF8.GetBytes(text)), new PipelineBuffer(rows, PipelineBufferMode.Output));
            return rows;
        }

        [Fact]
        public void AMalformedLineFailsTheReadInsteadOfDroppingTheRest()
        {
            Assert.Throws<MalformedDelimitedException>(() =>
                Process("Id,Name\n1,alpha\n2\n3,gamma\n", ("Id", DataType.DT_I4, 0, 0), ("Name", DataType.DT_WSTR, 20, 1)));
        }

        [Fact]
        public void OneInABooleanColumnIsTrue()
        {
            var rows = Process("Id,Active\n1,1\n2,0\n", ("Id", DataType.DT_I4, 0, 0), ("Active", DataType.DT_BOOL, 0, 1));
            Assert.Equal(2, rows.RowCount);
            Assert.Equal((object)true, rows.GetValue(0, 1));
            Assert.Equal((object)false, rows.GetValue(1, 1));
        }

        [Fact]
        public void EachColumnTakesTheFieldAtItsPackedIndex()
        {
            var rows = Process("Id,Name,Note\n1,alpha,x\n2,beta,y\n", ("Name", DataType.DT_WSTR, 20, 1), ("Id", DataType.DT_I4, 0, 0));
            Assert.Equal(2, rows.RowCount);
            Assert.Equal("alpha", rows.GetValue(0, 0));
            Assert.Equal(1, rows.GetValue(0, 1));
            Assert.Equal("beta", rows.GetValue(1, 0));
            Assert.Equal(2, rows.GetValue(1, 1));
        }

        [Fact]
        public void TheSourceParsesNumbersWithTheComponentLocale()
        {
            using (var server = new GarbeNix.TaskFactory.ConnectionManagers.Tests.LocalHttpServer((request, response) =>
                request.QueryString["op"] == "GETHOMEDIRECTORY" ? "{\"Path\":\"/user/hdfs\"}" : "Amount\n1,5\n"))
            {
                var h = new Harness(typeof(HadoopSource));
                h.Component.LocaleID = 1031; // German, where "1,5" is one and a half
                var cm = new Microsoft.SqlServer.Dts.Runtime.Package().Connections.Add(
                    typeof(GarbeNix.TaskFactory.ConnectionManagers.Hadoop.HadoopConnectionManager).AssemblyQualifiedName);
                cm.ConnectionString = "ServerHost=" + server.BaseUrl + ";UserName=hdfs";
                h.Component.RuntimeConnectionCollection["HADOOPCONNECTION"].ConnectionManager = cm;
                h.SetProperty("File Name", "/data/a.csv");
                var output = h.Component.OutputCollection[0];
                foreach (var (name, value) in new[] { ("Column Delimiter", (object)";"), ("Row Delimiter", "\\n"), ("Quoted Text Character", "\""), ("Does Data Contain Headers", true) })
                {
                    var property = output.CustomPropertyCollection.New();
                    property.Name = name;
                    property.Value = value;
                }
                h.AddOutputColumn(0, "Amount", DataType.DT_R8, 0, "Packed Data Column Index", 0);

                h.Wrapper.AcquireConnections(null);
                h.Wrapper.PreExecute();
                var rows = h.Prime(0);

                Assert.Equal(1.5, rows.GetValue(0, 0));
            }
        }
    }
}
