using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Providers.Ssis.Helpers;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Activities;
using Microsoft.SqlServer.Dts.Runtime;
using Xunit;
using Ssis2012Reader = GarbeNix.Common.Providers.Ssis2012.SsisReader;

// The readers of the three SSIS versions share the SSIS stand-in's statics; run them one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GarbeNix.Common.Providers.Ssis.Tests
{
    // The SSIS 2012 reader's ReadObjects starts at CarbonObjectRoot, whose licence check refuses here, so the test
    // begins behind it: the reader's own AddChild reads one 2012-format package file under a plain CarbonObject.
    public class Ssis2012ReaderTests
    {
        [Fact]
        public void Package2012IsReadIntoTheTree()
        {
            var path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Invoices2012.dtsx");
            var file = new FileSystemObject(path, Path.GetFileName(path), new FileInfo(path).Length, FileSystemObjectType.File, DateTime.Now, DateTime.Now, false);
            var parent = new CarbonObject("Packages", "Carbon.Virtual.Ssis.Folder");
            var messages = new ActivityMessageNode("Reading", StatusMessageType.Info);
            typeof(Ssis2012Reader).GetMethod("AddChild", BindingFlags.NonPublic | BindingFlags.Instance, null,
                    new[] { typeof(FileSystemObject), typeof(ICarbonObject), typeof(IEnumerable<string>), typeof(ActivityMessageNode), typeof(IFilterProvider) }, null)
                .Invoke(new Ssis2012Reader(new List<FileSystemObject>(), null, new PackageHelper()), new object[] { file, parent, new List<string>(), messages, null });

            var package = parent.Single();
            Assert.Equal("Invoices2012", package.ObjectName);
            Assert.StartsWith("file:", package.Properties.GetString("PackageLocation"));
            var tree = package.GetAllDescendents().ToList();
            Assert.Contains("Initial Catalog=Billing", tree.Single(x => x.ObjectName == "Billing").Properties.GetString("ConnectionString"));
            var year = tree.Single(x => x.ObjectType == typeof(Variable).FullName && x.Properties.GetString("Name") == "InvoiceYear");
            Assert.Equal("2012", year.Properties.GetString("Value"));
            Assert.Contains(tree.Single(x => x.ObjectName == "Load Invoices"), x => x.ObjectName == "DataFlow");
            var constraint = tree.Single(x => x.ObjectType == typeof(PrecedenceConstraint).FullName);
            Assert.Equal("{99999999-0000-0000-0000-000000000002}", constraint.Properties.GetString("ConstrainedExecutableID"));
        }
    }
}
