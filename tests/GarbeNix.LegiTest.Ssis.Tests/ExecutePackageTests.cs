using GarbeNix.Common.Enums;
using Microsoft.SqlServer.Dts.Runtime;
using Xunit;

namespace GarbeNix.LegiTest.Ssis.Tests
{
    /// <summary>A task that raises an error and fails, as a broken task in a package does.</summary>
    public class FailingTask : Task
    {
        public override DTSExecResult Execute(Connections connections, VariableDispenser variableDispenser, IDTSComponentEvents componentEvents, IDTSLogging log, object transaction)
        {
            componentEvents.FireError(1, "FailingTask", "The source file is missing", string.Empty, 0);
            return DTSExecResult.Failure;
        }
    }

    public class ExecutePackageTests
    {
        // What the code of an Execute Package step does: run the held package through its version's action
        // provider. (The step finds the provider by composition, which can't load the WPF-bound assemblies under
        // Mono, so the SSIS 2016 provider is made here.)
        private static bool RunAsExecutePackageStep(Package package, out string messages)
        {
            var holder = new PackageHolder(package, null, SqlServerVersion.Ssis2016);
            ISsisActionProvider actionProvider = new GarbeNix.LegiTest.Ssis2016.SsisActionProvider();
            Assert.Equal(holder.PackageVersion, actionProvider.Version);
            return actionProvider.Execute(holder, out messages);
        }

        [Fact]
        public void SmallPackageRunsAndSucceeds()
        {
            using (var package = new Package { Name = "Load" })
            {
                package.Executables.Add("STOCK:SEQUENCE");
                package.Executables.Add("STOCK:SEQUENCE");

                Assert.True(RunAsExecutePackageStep(package, out var messages));
                Assert.Equal(string.Empty, messages);
                Assert.Equal(DTSExecResult.Success, package.ExecutionResult);
            }
        }

        [Fact]
        public void FailingTaskFailsThePackageAndReportsItsError()
        {
            using (var package = new Package { Name = "Load" })
            {
                package.Executables.Add(typeof(FailingTask).AssemblyQualifiedName);

                Assert.False(RunAsExecutePackageStep(package, out var messages));
                Assert.Contains("The source file is missing", messages);
            }
        }
    }
}
