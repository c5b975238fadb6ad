using System.Text;
using System.Xml.Linq;
using GarbeNix.TaskFactory.Components.Transforms.Xml;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class XmlGeneratorTests
    {
        [Fact]
        public void RowsBecomeOneXmlDocument()
        {
            var h = new Harness(typeof(XmlTransform));
            h.Attach(0, ("Id", DataType.DT_I4, 0), ("Name", DataType.DT_WSTR, 50));
            var id = h.UseColumn(0, "Id");
            var name = h.UseColumn(0, "Name");
            h.SetProperty("XSD",
                "<Customers><Customer><TFMappingGroup>Input0</TFMappingGroup>" +
                "<TFMappingAttribute MappingName=\"Id\">#" + id.LineageID + "</TFMappingAttribute>" +
                "<Name>#" + name.LineageID + "</Name></Customer></Customers>");

            h.Wrapper.PreExecute();
            var output = h.Prime(0);
            h.Send(0, new object[] { 1, "alpha" }, new object[] { 2, "beta" });

            Assert.True(output.EndOfRowset);
            Assert.Equal(1, output.RowCount);
            var bytes = (byte[])output.GetValue(0, 0);
            var customers = XDocument.Parse(Encoding.UTF8.GetString(bytes).TrimStart('\uFEFF')).Root;
            Assert.Collection(customers.Elements("Customer"),
                c => { Assert.Equal("1", (string)c.Attribute("Id")); Assert.Equal("alpha", (string)c.Element("Name")); },
                c => { Assert.Equal("2", (string)c.Attribute("Id")); Assert.Equal("beta", (string)c.Element("Name")); });
        }
    }
}
