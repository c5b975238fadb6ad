using GarbeNix.Common.Enums;
using GarbeNix.LegiTest.Ssis;
using Microsoft.SqlServer.Dts.Runtime;
using Xunit;

namespace GarbeNix.LegiTest.Ssis2008.Tests
{
    public class ExecutePackageTests
    {
        // What an Execute Package step does for an SSIS 2008 package: run the held package through the 2008 action
        // provider. (The step finds the provider by composition, which can't load the WPF-bound assemblies under
        // Mono, so the provider is made here.)
        [Fact]
        public void SmallPackageRunsThroughTheSsis2008Provider()
        {
            using (var package = new Package { Name = "Load" })
            {
                package.Executables.Add("STOCK:SEQUENCE");
                var holder = new PackageHolder(package, null, SqlServerVersion.Sql2008);
                ISsisActionProvider actionProvider = new SsisActionProvider();
                Assert.Equal(holder.PackageVersion, actionProvider.Version);

                Assert.True(actionProvider.Execute(holder, out var messages));
                Assert.Equal(string.Empty, messages);
                Assert.Equal(DTSExecResult.Success, package.ExecutionResult);
            }
        }
    }
}
