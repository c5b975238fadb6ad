using System.Linq;
using GarbeNix.TaskFactory.Components.Destinations.OracleUpsert;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class OracleUpsertDestinationTests
    {
        [Fact]
        public void PackageSavedAtVersion3WithoutTheRebuildPropertyGetsItOnUpgrade()
        {
            var h = new Harness(typeof(OracleUpsertDestination));
            var properties = h.Component.CustomPropertyCollection;
            properties.RemoveObjectByID(properties.Cast<IDTSCustomProperty100>().First(p => p.Name == "Rebuild Temp Table Indexes").ID);
            h.Component.Version = 3;

            h.Wrapper.PerformUpgrade(0);

            var rebuild = properties.Cast<IDTSCustomProperty100>().Where(p => p.Name == "Rebuild Temp Table Indexes");
            Assert.False((bool)Assert.Single(rebuild).Value);
        }
    }
}
