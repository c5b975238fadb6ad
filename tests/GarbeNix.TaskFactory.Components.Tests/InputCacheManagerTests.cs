using System.IO;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.TaskFactory.Components.Destinations.Xml;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    /// <summary>The XML Output destination merges its inputs through the input cache manager.</summary>
    public class InputCacheManagerTests
    {
        [Fact]
        public void EachChildInputIsMatchedOnItsOwnKeyColumns()
        {
            var path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            var h = new Harness(typeof(XmlDestination2));
            h.Attach(0, ("Id", DataType.DT_I4, 0), ("Name", DataType.DT_WSTR, 50));
            h.Attach(1, ("CustomerId", DataType.DT_I4, 0), ("Item", DataType.DT_WSTR, 50));
            // The second child holds its key in another column than the first.
            h.Attach(2, ("Text", DataType.DT_WSTR, 50), ("CustomerId", DataType.DT_I4, 0));
            var id = h.UseColumn(0, "Id");
            var name = h.UseColumn(0, "Name");
            h.UseColumn(1, "CustomerId").CustomPropertyCollection["ParentColumn"].Value = "Input0.#" + id.LineageID;
            var item = h.UseColumn(1, "Item");
            var text = h.UseColumn(2, "Text");
            h.UseColumn(2, "CustomerId").CustomPropertyCollection["ParentColumn"].Value = "Input0.#" + id.LineageID;
            h.SetProperty("XSD",
                "<Customers><Customer><TFMappingGroup>Input0</TFMappingGroup><Name>#" + name.LineageID + "</Name>" +
                "<Order><TFMappingGroup>Input 1</TFMappingGroup><Item>#" + item.LineageID + "</Item></Order>" +
                "<Note><TFMappingGroup>Input 2</TFMappingGroup><Text>#" + text.LineageID + "</Text></Note></Customer></Customers>");
            h.UseFile("XMLFILECONNECTION", path);

            h.Wrapper.PreExecute();
            h.Send(0, new object[] { 1, "alpha" }, new object[] { 2, "beta" });
            h.Send(1, new object[] { 1, "ink" }, new object[] { 2, "pen" });
            h.Send(2, new object[] { "first", 1 }, new object[] { "second", 2 });

            var customers = XDocument.Load(path).Root;
            File.Delete(path);
            Assert.Collection(customers.Elements("Customer"),
                c =>
                {
                    Assert.Equal("alpha", (string)c.Element("Name"));
                    Assert.Equal(new[] { "ink" }, c.Elements("Order").Select(o => (string)o.Element("Item")));
                    Assert.Equal(new[] { "first" }, c.Elements("Note").Select(n => (string)n.Element("Text")));
                },
                c =>
                {
                    Assert.Equal("beta", (string)c.Element("Name"));
                    Assert.Equal(new[] { "pen" }, c.Elements("Order").Select(o => (string)o.Element("Item")));
                    Assert.Equal(new[] { "second" }, c.Elements("Note").Select(n => (string)n.Element("Text")));
                });
        }
    }
}
