using System;
using GarbeNix.UI.Extensibility;
using Xunit;

namespace GarbeNix.UI.Extended.Tests
{
    public class PluginCatalogTests
    {
        [Fact]
        public void CatalogItemWithANestedFeatureTypeIsSavedAndReadBack()
        {
            var item = new PluginCatalogItem("/opt/plugins/Csvplugin.dll", 2048, new DateTime(2024, 3, 7, 10, 0, 0, DateTimeKind.Utc), "TestPlugin.CsvLicenseInfo");
            item.TypeNames.Add("TestPlugin.CsvFeature");
            item.TypeNames.Add("TestPlugin.Viewers+CsvFeature");

            var loaded = new PluginCatalogItem(item.ToXElement());

            Assert.Equal(new[] { "TestPlugin.CsvFeature", "TestPlugin.Viewers+CsvFeature" }, loaded.TypeNames);
        }
    }
}
