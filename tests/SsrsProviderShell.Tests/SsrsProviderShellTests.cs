using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.SsrsProviderShell;
using GarbeNix.Common.Providers.SsrsProviderShell.Models;
using Microsoft.ReportingServices.RdlObjectModel;
using Xunit;

namespace SsrsProviderShell.Tests
{
    public class SsrsProviderShellTests
    {
        private static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;

        private static ICarbonObject Child(ICarbonObject node, params string[] path)
        {
            return path.Aggregate(node, (n, name) => n.Single(c => c.ObjectName == name));
        }

        private static string Prop(ICarbonObject node, string key)
        {
            return node.Properties.Single(p => p.PropertyKey == key).Value;
        }

        // The shell's work behind the licence step: SsrsReaderExt.ReadRdlFile's Report.Load and extraction from
        // RdlomReport down (its root node and CarbonWriter check the licence, which refuses here).
        [Fact]
        public void RdlFileLoadsAndExtractsIntoTheReportTree()
        {
            var report = Report.Load(Path.Combine(Dir, "Sales.rdl"));
            var node = new CarbonObject("Sales", report.GetType());
            ProviderExtractBase.LoadObject(report, node, RdlomReport.Read, null, null, new DummyReferenceResolver(), 0, 1);

            Assert.Equal("6.5in", Prop(node, "Width"));
            Assert.Equal("Data Source=127.0.0.1;Initial Catalog=Sales", Prop(Child(node, "DataSources", "SalesDb", "ConnectionProperties"), "ConnectString"));
            Assert.Equal("SalesDb", Prop(Child(node, "DataSets", "SalesData", "Query", "DataSource"), "Name"));
            Assert.Equal("=Parameters!Year.Value", Prop(Child(node, "DataSets", "SalesData", "Query", "QueryParameters", "@Year"), "Value"));
            Assert.Equal("Integer", Prop(Child(node, "ReportParameters", "Year"), "DataType"));

            var tablix = Child(node, "Body", "ReportItems", "SalesTable");
            Assert.Equal("Microsoft.ReportingServices.RdlObjectModel.Tablix", tablix.ObjectType);
            Assert.Equal("RegionGroup", Prop(Child(tablix, "TablixRowHierarchy", "TablixMembers", "Item Value 0", "Group"), "Name"));
            Assert.Equal("RegionValue", Prop(Child(tablix, "TablixBody", "TablixRows", "Item Value 0", "TablixCells", "Item Value 0", "CellContents", "ReportItem"), "Name"));

            var series = Child(node, "Body", "ReportItems", "SalesChart", "ChartData", "ChartSeriesCollection", "Amount");
            Assert.Equal("Bar", Prop(series, "Type"));
            Assert.Equal("=Sum(Fields!Amount.Value)", Prop(Child(series, "ChartDataPoints", "Item Value 0", "ChartDataPointValues"), "Y"));
        }

        // A report item that none of the item kinds with their own extractor covers (here a line) still gets the
        // common report item properties.
        [Fact]
        public void ALineInTheBodyKeepsItsReportItemProperties()
        {
            var path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".rdl");
            File.WriteAllText(path,
                "<Report xmlns=\"http://schemas.microsoft.com/sqlserver/reporting/2016/01/reportdefinition\"><ReportSections><ReportSection>" +
                "<Body><ReportItems><Line Name=\"Divider\"><Top>0.5in</Top><Height>0in</Height><Width>6in</Width></Line></ReportItems>" +
                "<Height>1in</Height></Body><Width>6.5in</Width><Page /></ReportSection></ReportSections></Report>");
            try
            {
                var report = Report.Load(path);
                var node = new CarbonObject("Lines", report.GetType());
                ProviderExtractBase.LoadObject(report, node, RdlomReport.Read, null, null, new DummyReferenceResolver(), 0, 1);

                var line = Child(node, "Body", "ReportItems", "Divider");
                Assert.Equal("Divider", Prop(line, "Name"));
                Assert.Equal("0.5in", Prop(line, "Top"));
            }
            finally
            {
                File.Delete(path);
            }
        }

        // A file that holds no report: ReadRdlFile fails before it writes anything, and Main reports the exception with exit code 1.
        [Fact]
        public void FileWithoutReportFails()
        {
            Assert.Throws<InvalidDataException>(() => SsrsReaderExt.ReadRdlFile(Path.Combine(Dir, "NotAReport.rdl"), "NotAReport"));
        }

        // Wrong arguments end with exit code 1 (here already at the licence step, which refuses and ends the program).
        [Fact]
        public void NoArgumentsExitWithFailure()
        {
            var exe = Path.Combine(Dir, "GarbeNix.Common.Providers.SsrsProviderShell.exe");
            var mono = Type.GetType("Mono.Runtime") != null;
            var info = new ProcessStartInfo(mono ? "mono" : exe, mono ? "\"" + exe + "\"" : string.Empty)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            };

            using (var process = Process.Start(info))
            {
                process.StandardOutput.ReadToEnd();
                process.StandardError.ReadToEnd();
                process.WaitForExit();
                Assert.Equal(1, process.ExitCode);
            }
        }
    }
}
