using System;
using System.IO;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Providers.Ssrs;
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

        // FileReader starts the shell per report ("<rdl path>" "<name>") and takes the report node only from a temp
        // file whose path the shell prints with exit code 0. Here the shell stops at its licence step (exit code 1,
        // nothing on standard output), so the report is left out without an error and no temp file is read.
        [Fact]
        public void ReportIsLeftOutWhenTheShellFails()
        {
            var parent = new CarbonObject("Reports", typeof(Directory));
            var message = new ActivityMessageNode("Test", StatusMessageType.Info);

            new FileReader(() => Shell).ProcessFileLocation(parent, Path.Combine(Dir, "Reports", "Sales.rdl"), null, message, new DummyReferenceResolver());

            Assert.True(File.Exists(Shell));
            Assert.Empty(parent);
            Assert.False(HasError(message));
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
    }
}
