using GarbeNix.TaskFactory.Components.Transforms.PackData;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class PackDataTests
    {
        private static IDTSBuffer100 Pack(string template, PackDataTransform.TemplateTypeEnum format, params object[][] rows)
        {
            var pack = new Harness(typeof(PackDataTransform));
            pack.Attach(0, ("Id", DataType.DT_I4, 0), ("Name", DataType.DT_WSTR, 50));
            pack.SetProperty("Pack Data Template", template);
            pack.SetProperty("Pack Data Template Format", format);
            pack.Wrapper.PreExecute();
            var packed = pack.Prime(0);
            pack.Send(0, rows);
            Assert.True(packed.EndOfRowset);
            return packed;
        }

        [Fact]
        public void PackedJsonUnpacksToTheSameColumns()
        {
            var packed = Pack("{\"Id\":{{Input.Id}},\"Name\":\"{{Input.Name}}\"}", PackDataTransform.TemplateTypeEnum.Json,
                new object[] { 1, "alpha" }, new object[] { 2, "be\"ta" });
            Assert.Equal(2, packed.RowCount);
            Assert.Equal("{\"Id\":2,\"Name\":\"be\\\"ta\"}", packed.GetValue(1, 2));

            var unpack = JsonUnpacker();
            unpack.Wrapper.PreExecute();
            var unpacked = unpack.Prime(1);
            unpack.Send(0, new[] { packed.GetValue(0, 2) }, new[] { packed.GetValue(1, 2) });

            Assert.Equal(2, unpacked.RowCount);
            Assert.Equal(1, System.Convert.ToInt32(unpacked.GetValue(0, 0)));
            Assert.Equal("alpha", unpacked.GetValue(0, 1));
            Assert.Equal(2, System.Convert.ToInt32(unpacked.GetValue(1, 0)));
            Assert.Equal("be\"ta", unpacked.GetValue(1, 1));
        }

        [Fact]
        public void UnreadablePackedRowGoesToTheErrorOutput()
        {
            var unpack = JsonUnpacker();
            unpack.Component.InputCollection[0].ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow;
            unpack.Wrapper.PreExecute();
            var unpacked = unpack.Prime(1);
            var rows = unpack.Send(0, new object[] { "{\"Id\":3,\"Name\":\"gamma\"}" }, new object[] { "not json" });

            Assert.Equal(1, unpacked.RowCount);
            Assert.Equal("gamma", unpacked.GetValue(0, 1));
            Assert.Equal(unpack.Component.OutputCollection[2].ID, rows.GetRowOutput(1));
            Assert.False(string.IsNullOrEmpty((string)rows.GetValue(1, 1)));
        }

        /// <summary>An Unpack Data transform reading Id and Name from JSON in its input column PackedColumn.</summary>
        private static Harness JsonUnpacker()
        {
            var unpack = new Harness(typeof(UnpackDataTransform));
            unpack.Attach(0, ("PackedColumn", DataType.DT_NTEXT, 0));
            var packedColumn = unpack.UseColumn(0, "PackedColumn").CustomPropertyCollection.New();
            packedColumn.Name = "Is Packed Data Column";
            packedColumn.Value = true;
            unpack.SetProperty("Packed Data Format", PackedDataFormatEnum.Json);
            unpack.AddOutputColumn(1, "Id", DataType.DT_I4, 0, "Token Path", "Id");
            unpack.AddOutputColumn(1, "Name", DataType.DT_WSTR, 50, "Token Path", "Name");
            return unpack;
        }

        [Fact]
        public void XmlTemplateFormatEscapesValues()
        {
            var packed = Pack("<Row Name=\"{{Input.Name}}\"/>", PackDataTransform.TemplateTypeEnum.Xml, new object[] { 1, "a<b&c" });
            Assert.Equal("<Row Name=\"a&lt;b&amp;c\"/>", packed.GetValue(0, 2));
        }
    }
}
