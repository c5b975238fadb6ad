using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Providers.Ssrs;
using GarbeNix.Common.ResourceLocations;
using GarbeNix.UI.Activities;
using Xunit;

namespace GarbeNix.Common.Providers.Ssrs.Tests
{
    public class FileReaderTests
    {
        private static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;

        private static readonly string Shell = Path.Combine(Dir, "GarbeNix.Common.Providers.SsrsProviderShell.exe");

        private static bool HasError(ActivityMessageNode node)
        {
            return node.Any(x => x.MessageType == StatusMessageType.Error || HasError(x));
        }

        // SsrsReader's file reader starts the shell per report ("<rdl path>" "<name>") from beside the provider's assembly,
        // where the provider's own build puts it (this project does not reference the shell), and takes the report node
        // only from a temp file whose path the shell prints with exit code 0. The shell starts and stops at its licence
        // step (exit code 1, the licence manager's message on standard error), so the report is left out without an
        // error; a shell that is not found would be logged as an error for the path.
        [Fact]
        public void ReaderStartsTheShellBesideTheProviderWhichRefusesTheLicence()
        {
            var report = Path.Combine(Dir, "Reports", "Sales.rdl");
            var location = (FileLocation)Location.CreateLocation(ResourceLocationType.SsrsFileLocation);
            location.Path = report;
            var reader = new SsrsReader(location, null, WellKnownRegister.Providers.Ssrs.UniqueId);
            var fileReader = (FileReader)typeof(SsrsReader).GetField("_fileReader", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(reader);
            var shell = (string)typeof(SsrsReader).GetMethod("GetPathToSsrsProviderShell", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(reader, null);
            var parent = new CarbonObject("Reports", typeof(Directory));
            var message = new ActivityMessageNode("Test", StatusMessageType.Info);

            fileReader.ProcessFileLocation(parent, report, null, message, new DummyReferenceResolver());

            Assert.Empty(parent);
            Assert.False(HasError(message));
            var mono = Type.GetType("Mono.Runtime") != null;
            var arguments = "\"" + report + "\" \"Sales\"";
            var info = new ProcessStartInfo(mono ? "mono" : shell, mono ? "\"" + shell + "\" " + arguments : arguments)
            {
                UseShellExecute = false,
                RedirectStandardError = true
            };
            using (var process = Process.Start(info))
            {
                var error = process.StandardError.ReadToEnd();
                process.WaitForExit();
                Assert.Equal(1, process.ExitCode);
                Assert.Contains("starting the license manager", error);
            }
        }

        // A report project lists its items; each is read on its own (data sources and shared data sets need no shell),
        // and a data source without a name is logged as an error for its path while the other items are kept.
        [Fact]
        public void ReportProjectReadsItsItemsAndLogsTheBadOne()
        {
            var parent = new CarbonObject("Reports", typeof(Directory));
            var message = new ActivityMessageNode("Test", StatusMessageType.Info);

            new FileReader(() => Shell).ProcessFileLocation(parent, Path.Combine(Dir, "Reports", "Project", "Reports.rptproj"), null, message, new DummyReferenceResolver());

            var project = parent.Single();
            Assert.Equal("Reports", project.ObjectName);
            var dataSource = project.Single(x => x.ObjectName == "SalesDb");
            Assert.Equal("Data Source=127.0.0.1;Initial Catalog=Sales", dataSource.Properties.Get("ConnectString", string.Empty));
            Assert.Equal("SQL", dataSource.Properties.Get("Extension", string.Empty));
            Assert.Single(project, x => x.ObjectName == "Regions");
            Assert.Equal(2, project.Count());
            Assert.True(HasError(message));
        }

        // A folder walk logs a file that fails (a data source without a name) and goes on with the rest of the tree.
        [Fact]
        public void FolderWalkGoesOnPastAFileThatFails()
        {
            var folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(Path.Combine(folder, "Shared"));
            File.Copy(Path.Combine(Dir, "Reports", "Project", "Unnamed.rds"), Path.Combine(folder, "Unnamed.rds"));
            File.Copy(Path.Combine(Dir, "Reports", "Project", "SalesDb.rds"), Path.Combine(folder, "Shared", "SalesDb.rds"));
            var parent = new CarbonObject("Reports", typeof(Directory));
            var message = new ActivityMessageNode("Test", StatusMessageType.Info);

            try
            {
                new FileReader(() => Shell).ProcessFileLocation(parent, folder, null, message, new DummyReferenceResolver());
            }
            finally
            {
                Directory.Delete(folder, true);
            }

            var shared = parent.Single().Single(x => x.ObjectName == "Shared");
            Assert.Equal("SalesDb", shared.Single().ObjectName);
            Assert.True(HasError(message));
        }
    }
}
