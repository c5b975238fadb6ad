using System.IO;
using System.Xml.Linq;
using GarbeNix.TaskFactory.Components.Destinations.Xml;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class XmlDestinationTests
    {
        [Fact]
        public void RowsAreWrittenThroughTheTemplate()
        {
            var path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            var h = new Harness(typeof(XmlDestination2));
            h.Attach(0, ("Id", DataType.DT_I4, 0), ("Name", DataType.DT_WSTR, 50));
            var id = h.UseColumn(0, "Id");
            var name = h.UseColumn(0, "Name");
            h.SetProperty("XSD",
                "<Customers><Customer><TFMappingGroup>Input0</TFMappingGroup>" +
                "<TFMappingAttribute MappingName=\"Id\">#" + id.LineageID + "</TFMappingAttribute>" +
                "<Name>#" + name.LineageID + "</Name></Customer></Customers>");
            h.UseFile("XMLFILECONNECTION", path);

            h.Wrapper.PreExecute();
            h.Send(0, new object[] { 1, "alpha" }, new object[] { 2, "b<eta" });

            var customers = XDocument.Load(path).Root;
            File.Delete(path);
            Assert.Equal("Customers", customers.Name.LocalName);
            Assert.Collection(customers.Elements("Customer"),
                c => { Assert.Equal("1", (string)c.Attribute("Id")); Assert.Equal("alpha", (string)c.Element("Name")); },
                c => { Assert.Equal("2", (string)c.Attribute("Id")); Assert.Equal("b<eta", (string)c.Element("Name")); });
        }
    }
}
