using System.Linq;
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

        [Fact]
        public void NamespacesDeclaredOnTheTemplateRootAreKept()
        {
            var h = new Harness(typeof(XmlTransform));
            h.Attach(0, ("Name", DataType.DT_WSTR, 50));
            var name = h.UseColumn(0, "Name");
            h.SetProperty("XSD",
                "<Customers xmlns=\"urn:customers\" xmlns:x=\"urn:extra\"><Customer><TFMappingGroup>Input0</TFMappingGroup>" +
                "<Name>#" + name.LineageID + "</Name></Customer></Customers>");

            h.Wrapper.PreExecute();
            var output = h.Prime(0);
            h.Send(0, new object[] { "alpha" });

            XNamespace ns = "urn:customers";
            var customers = XDocument.Parse(Encoding.UTF8.GetString((byte[])output.GetValue(0, 0)).TrimStart('\uFEFF')).Root;
            Assert.Equal(ns + "Customers", customers.Name);
            Assert.Equal("urn:extra", (string)customers.Attribute(XNamespace.Xmlns + "x"));
            Assert.Equal("alpha", (string)customers.Element(ns + "Customer").Element(ns + "Name"));
        }

        [Fact]
        public void RowsOfASecondInputAreMergedUnderTheirParentRows()
        {
            var h = new Harness(typeof(XmlTransform));
            h.Attach(0, ("Id", DataType.DT_I4, 0), ("Name", DataType.DT_WSTR, 50));
            // Attaching the first input added "Input 1", a free slot for the second path.
            h.Attach(1, ("CustomerId", DataType.DT_I4, 0), ("Item", DataType.DT_WSTR, 50));
            var id = h.UseColumn(0, "Id");
            var name = h.UseColumn(0, "Name");
            h.UseColumn(1, "CustomerId").CustomPropertyCollection["ParentColumn"].Value = "Input0.#" + id.LineageID;
            var item = h.UseColumn(1, "Item");
            h.SetProperty("XSD",
                "<Customers><Customer><TFMappingGroup>Input0</TFMappingGroup><Name>#" + name.LineageID + "</Name>" +
                "<Order><TFMappingGroup>Input 1</TFMappingGroup><Item>#" + item.LineageID + "</Item></Order></Customer></Customers>");

            h.Wrapper.PreExecute();
            var output = h.Prime(0);
            h.Send(0, new object[] { 1, "alpha" }, new object[] { 2, "beta" });
            Assert.Equal(0, output.RowCount);
            h.Send(1, new object[] { 2, "pen" }, new object[] { 1, "ink" }, new object[] { 2, "pad" });

            Assert.Equal(1, output.RowCount);
            var customers = XDocument.Parse(Encoding.UTF8.GetString((byte[])output.GetValue(0, 0)).TrimStart('\uFEFF')).Root;
            Assert.Collection(customers.Elements("Customer"),
                c => { Assert.Equal("alpha", (string)c.Element("Name")); Assert.Equal(new[] { "ink" }, c.Elements("Order").Select(o => (string)o.Element("Item"))); },
                c => { Assert.Equal("beta", (string)c.Element("Name")); Assert.Equal(new[] { "pen", "pad" }, c.Elements("Order").Select(o => (string)o.Element("Item"))); });
        }
    }
}
