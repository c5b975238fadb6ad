using GarbeNix.Common.Enums;
using GarbeNix.LegiTest.Ssis;
using Microsoft.SqlServer.Dts.Runtime;
using Xunit;

namespace GarbeNix.LegiTest.Ssis2008.Tests
{
    public class ExecutePackageTests
    {
        // What an Execute Package step does for an SSIS 2008 package: the holder finds the 2008 action provider by
        // composition and runs the held package through it.
        [Fact]
        public void SmallPackageRunsThroughTheSsis2008Provider()
        {
            using (var package = new Package { Name = "Load" })
            {
                package.Executables.Add("STOCK:SEQUENCE");
                var holder = new PackageHolder(package, null, SqlServerVersion.Sql2008);
                ISsisActionProvider actionProvider = holder.GetActionProvider();
                Assert.IsType<SsisActionProvider>(actionProvider);

                Assert.True(actionProvider.Execute(holder, out var messages));
                Assert.Equal(string.Empty, messages);
                Assert.Equal(DTSExecResult.Success, package.ExecutionResult);
            }
        }
    }
}
