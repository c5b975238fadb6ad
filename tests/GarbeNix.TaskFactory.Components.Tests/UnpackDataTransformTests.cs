using System.Text;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class UnpackDataTransformTests
    {
        [Fact]
        public void LongTextOutputIsWrittenInItsCodePage()
        {
            var unpack = new Harness(typeof(UnpackDataTransform));
            unpack.Attach(0, ("PackedColumn", DataType.DT_WSTR, 4000));
            var packedColumn = unpack.UseColumn(0, "PackedColumn").CustomPropertyCollection.New();
            packedColumn.Name = "Is Packed Data Column";
            packedColumn.Value = true;
            unpack.SetProperty("Packed Data Format", PackedDataFormatEnum.Json);
            var name = unpack.Component.OutputCollection[1].OutputColumnCollection.New();
            name.Name = "Name";
            name.SetDataTypeProperties(DataType.DT_TEXT, 0, 0, 0, 1252);
            var tokenPath = name.CustomPropertyCollection.New();
            tokenPath.Name = "Token Path";
            tokenPath.Value = "Name";

            unpack.Wrapper.PreExecute();
            var unpacked = unpack.Prime(1);
            unpack.Send(0, new object[] { "{\"Name\":\"caf\u00e9\"}" });

            Assert.Equal(1, unpacked.RowCount);
            Assert.Equal(Encoding.GetEncoding(1252).GetBytes("caf\u00e9"), (byte[])unpacked.GetValue(0, 0));
        }
    }
}
