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
using SSIS2008Provider;
using Xunit;

namespace GarbeNix.Common.Providers.Ssis.Tests
{
    // The SSIS 2008 reader's ReadObjects starts at CarbonObjectRoot, whose licence check refuses here, so these
    // tests begin behind it: the reader's own AddChild reads one package file under a plain CarbonObject.
    public class Ssis2008ReaderTests
    {
        private static string DataFile(string name) => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", name);

        private static ICarbonObject ReadFile(string name, ActivityMessageNode messages)
        {
            var path = DataFile(name);
            var file = new FileSystemObject(path, Path.GetFileName(path), new FileInfo(path).Length, FileSystemObjectType.File, DateTime.Now, DateTime.Now, false);
            var parent = new CarbonObject("Packages", "Carbon.Virtual.Ssis.Folder");
            var reader = new SsisReader(new List<FileSystemObject>(), null, new PackageHelper());
            typeof(SsisReader).GetMethod("AddChild", BindingFlags.NonPublic | BindingFlags.Instance, null,
                    new[] { typeof(FileSystemObject), typeof(ICarbonObject), typeof(IEnumerable<string>), typeof(ActivityMessageNode), typeof(IFilterProvider) }, null)
                .Invoke(reader, new object[] { file, parent, new List<string>(), messages, null });
            return parent;
        }

        private static IEnumerable<ActivityMessageNode> Flatten(ActivityMessageNode node) => new[] { node }.Concat(node.SelectMany(Flatten));

        [Fact]
        public void Package2008IsReadIntoTheTree()
        {
            var package = ReadFile("Customers2008.dtsx", new ActivityMessageNode("Reading", StatusMessageType.Info)).Single();
            Assert.Equal("Customers2008", package.ObjectName);
            Assert.StartsWith("file:", package.Properties.GetString("PackageLocation"));
            var tree = package.GetAllDescendents().ToList();

            var connection = tree.Single(x => x.ObjectName == "Crm");
            Assert.Contains("Initial Catalog=Crm", connection.Properties.GetString("ConnectionString"));
            var rowLimit = tree.Single(x => x.ObjectType == typeof(Variable).FullName && x.Properties.GetString("Name") == "RowLimit");
            Assert.Equal("100", rowLimit.Properties.GetString("Value"));
            Assert.Contains(tree.Single(x => x.ObjectName == "Copy Customers"), x => x.ObjectName == "DataFlow");
            var constraint = tree.Single(x => x.ObjectType == typeof(PrecedenceConstraint).FullName);
            Assert.Equal("{EEEEEEEE-0000-0000-0000-000000000002}", constraint.Properties.GetString("ConstrainedExecutableID"));
        }

        [Fact]
        public void MalformedPackageIsReportedAndLeftOut()
        {
            var messages = new ActivityMessageNode("Reading", StatusMessageType.Info);
            Assert.Empty(ReadFile("Broken.dtsx", messages));
            Assert.Equal(StatusMessageType.Error, messages.MessageType);
            Assert.Contains(Flatten(messages), x => x.Text == nameof(InvalidDataException));
        }
    }
}
