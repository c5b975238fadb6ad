using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Xml.Serialization;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Providers.Ssis2017;
using GarbeNix.Common.Providers.Ssis2017.Serialization;
using GarbeNix.Common.Wrappers;
using Microsoft.SqlServer.Dts.Runtime;
using Xunit;

namespace GarbeNix.Common.Providers.Ssis.Tests
{
    // The reader's ReadObjects starts at CarbonObjectRoot, whose licence check refuses here, so these tests begin
    // behind it: the package is loaded by PackageLoader and its content read into a plain CarbonObject by the
    // reader's own ReadPackageContent.
    public class SsisReaderTests
    {
        private static string DataFile(string name) => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", name);

        private static FileSystemObject FileObject(string path) =>
            new FileSystemObject(path, Path.GetFileName(path), new FileInfo(path).Length, FileSystemObjectType.File, DateTime.Now, DateTime.Now, false);

        private static ICarbonObject ReadPackage(Package package)
        {
            var packageObject = new CarbonObject(package.Name, typeof(Package));
            typeof(SsisReader).GetMethod("ReadPackageContent", BindingFlags.NonPublic | BindingFlags.Static)
                .Invoke(null, new object[] { package, new List<string>(), packageObject, null });
            return packageObject;
        }

        [Fact]
        public void PackageContentIsReadIntoTheTree()
        {
            using (var package = PackageLoader.LoadPackage(FileObject(DataFile("Orders.dtsx")), 0))
            {
                var tree = ReadPackage(package).GetAllDescendents().ToList();

                var connection = tree.Single(x => x.ObjectName == "Warehouse");
                Assert.Equal(typeof(Microsoft.SqlServer.Dts.Runtime.ConnectionManager).FullName, connection.ObjectType);
                Assert.Contains("Initial Catalog=Warehouse", connection.Properties.GetString("ConnectionString"));

                var variables = tree.Where(x => x.ObjectType == typeof(Variable).FullName).ToList();
                var batchSize = variables.Single(x => x.Properties.GetString("Name") == "BatchSize");
                Assert.Equal("User::BatchSize", batchSize.Properties.GetString("QualifiedName"));
                Assert.Equal("500", batchSize.Properties.GetString("Value"));
                Assert.Equal("North", variables.Single(x => x.Properties.GetString("Name") == "Region").Properties.GetString("Value"));

                var dataFlow = tree.Single(x => x.ObjectName == "Load Orders");
                Assert.Equal("Data Flow Task", dataFlow.Properties.GetString("Description"));
                Assert.Contains(dataFlow, x => x.ObjectName == "DataFlow");

                var constraint = tree.Single(x => x.ObjectType == typeof(PrecedenceConstraint).FullName);
                Assert.Equal("{BBBBBBBB-0000-0000-0000-000000000002}", constraint.Properties.GetString("ConstrainedExecutableID"));
                Assert.Contains(tree, x => x.ObjectName == "Archive");
            }
        }

        // An event's parameters are read into the tree under the event.
        [Fact]
        public void EventParametersAreReadUnderTheirEvent()
        {
            using (var package = PackageLoader.LoadPackage(FileObject(DataFile("Orders.dtsx")), 0))
            {
                package.EventInfos.Add("OnRowsLoaded", "Rows loaded", true, new[] { "RowCount" }, new[] { TypeCode.Int32 }, new[] { "Rows written" });

                var tree = ReadPackage(package).GetAllDescendents().ToList();

                var parameter = tree.Single(x => x.ObjectName == "OnRowsLoaded").Single();
                Assert.Equal("RowCount", parameter.Properties.GetString("Name"));
            }
        }

        [Fact]
        public void PackageVersionComesFromTheFormatVersionOrAnEncryptedRoot()
        {
            var helper = new GarbeNix.Common.Providers.Ssis.Helpers.PackageHelper();
            Assert.Equal(SqlServerVersion.Sql2014, helper.GetPackageSsisVersion(File.ReadAllText(DataFile("Orders.dtsx"))));
            Assert.Equal(SqlServerVersion.Encrypted, helper.GetPackageSsisVersion("<EncryptedData xmlns=\"http://www.w3.org/2001/04/xmlenc#\" />"));
        }

        [Fact]
        public void MalformedPackageGivesTheLoadersError()
        {
            var path = DataFile("Broken.dtsx");
            var error = Assert.Throws<InvalidDataException>(() => PackageLoader.LoadPackage(FileObject(path), 0));
            Assert.Contains(path, error.Message);
            Assert.IsAssignableFrom<DtsException>(error.InnerException);
        }

        [Fact]
        public void IspacManifestIsRead()
        {
            var ispac = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".ispac");
            using (var zip = ZipFile.Open(ispac, ZipArchiveMode.Create))
                zip.CreateEntryFromFile(DataFile("Project.manifest"), "@Project.manifest");
            try
            {
                ProjectManifest manifest;
                using (var zip = ZipFile.OpenRead(ispac))
                using (var stream = zip.GetEntry("@Project.manifest").Open())
                    manifest = (ProjectManifest)new XmlSerializer(typeof(ProjectManifest)).Deserialize(stream);

                Assert.Equal(DTSProtectionLevel.DontSaveSensitive, manifest.ProtectionLevel);
                Assert.Equal("Sales", manifest.Properties["Name"]);
                Assert.Equal(new[] { "Orders.dtsx", "Helper.dtsx" }, manifest.Packages.Select(x => x.Name));
                Assert.True(manifest.Packages[0].EntryPoint);
            }
            finally
            {
                File.Delete(ispac);
            }
        }

        // A manifest property written as an empty, self-closing element is read as an empty value.
        [Fact]
        public void ManifestWithAnEmptyPropertyIsRead()
        {
            var xml = File.ReadAllText(DataFile("Project.manifest")).Replace("<SSIS:Property SSIS:Name=\"Name\">Sales</SSIS:Property>",
                "<SSIS:Property SSIS:Name=\"Name\">Sales</SSIS:Property><SSIS:Property SSIS:Name=\"Description\" />");

            var manifest = (ProjectManifest)new XmlSerializer(typeof(ProjectManifest)).Deserialize(new StringReader(xml));

            Assert.Equal("", manifest.Properties["Description"]);
            Assert.Equal("1", manifest.Properties["VersionMajor"]);
        }

        [Fact]
        public void SavedPackageListComesBackThroughItsEditor()
        {
            // A comparison manifest keeps each side's packages as the editor's Serialize text.
            var editor = new ListOfFileSystemObjectEditor();
            var text = editor.Serialize(new[] { FileObject(DataFile("Orders.dtsx")), FileObject(DataFile("Invoices2012.dtsx")) });

            var packages = editor.Deserialize(text);

            Assert.Equal(new[] { "Orders.dtsx", "Invoices2012.dtsx" }, packages.Select(x => x.Name));
            Assert.Equal(new[] { DataFile("Orders.dtsx"), DataFile("Invoices2012.dtsx") }, packages.Select(x => x.FullPath));
        }
    }
}
