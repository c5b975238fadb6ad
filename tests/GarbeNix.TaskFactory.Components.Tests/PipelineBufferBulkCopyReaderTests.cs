using System;
using System.Data;
using System.Reflection;
using GarbeNix.TaskFactory.Components.Destinations.FactTable;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    /// <summary>
    /// The readers that hand a pipeline buffer to a bulk copy (SQL Server for Fact Table, Oracle for Oracle
    /// Upsert). With no server here, the bulk copy's part is done by calling Read as it does.
    /// </summary>
    public class PipelineBufferBulkCopyReaderTests
    {
        [Theory]
        [InlineData("InputCaching.SqlServerPipelineBufferBulkCopyReader", "_buffer")]
        [InlineData("InputCaching.PipelineBufferDataReader", "m_CurrentBuffer")]
        public void RowsOfTheBufferThatEndsTheRowsetAreRead(string readerType, string bufferField)
        {
            var pipe = new MainPipeClass();
            var source = pipe.ComponentMetaDataCollection.New();
            var output = source.OutputCollection.New();
            output.OutputColumnCollection.New().SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0);
            var rows = pipe.BufferManager.CreateBuffer(output.Buffer, source);
            rows.SetValue(rows.AddRow(), 0, 1);
            rows.SetValue(rows.AddRow(), 0, 2);
            rows.SetEndOfRowset();

            var type = typeof(FactTableDestination).Assembly.GetType(readerType);
            var reader = (IDataReader)Activator.CreateInstance(type, true);
            type.GetField(bufferField, BindingFlags.NonPublic | BindingFlags.Instance).SetValue(reader, new PipelineBuffer(rows, PipelineBufferMode.Input));

            Assert.True(reader.Read());
            Assert.True(reader.Read());
            Assert.False(reader.Read());
        }
    }
}
