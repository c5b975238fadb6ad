extern alias Ssas2016;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Providers.Ssas.Helpers;
using GarbeNix.Common.Providers.Ssas2012;
using GarbeNix.Common.Providers.Ssas2012.AmoExtract;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.UI.Activities;
using GarbeNix.UI.Sql.Enums;
using Microsoft.AnalysisServices;
using Xunit;
using Tabular = Microsoft.AnalysisServices.Tabular;
using Amo2016 = Ssas2016::GarbeNix.Common.Providers.Ssas2016.AmoExtract;

namespace GarbeNix.Common.Providers.Ssas.Tests
{
    public class SsasProviderTests
    {
        private sealed class Reporter : IProgressReporter
        {
            public ActivityMessageNode RootMessageNode { get; } = new ActivityMessageNode("Reading objects", StatusMessageType.Information);

            public void OnProgressUpdated(int percentComplete)
            {
            }
        }

        // An in-memory server (the AMO stand-in's Connect joins it by its data source) with one multidimensional database.
        private static Server SalesServer(string name)
        {
            var server = new Server();
            server.Connect("Data Source=" + name);
            var database = server.Databases.Add(new Database("Sales", "Sales"));
            database.Dimensions.Add(new Dimension("Date", "Date"));
            var cube = database.Cubes.Add(new Cube("SalesCube", "SalesCube"));
            cube.Dimensions.Add(new CubeDimension("Date", "Date"));
            var group = cube.MeasureGroups.Add(new MeasureGroup("Sales", "Sales"));
            group.Measures.Add(new Measure("Amount", "Amount"));
            return server;
        }

        private static ICarbonObject Read(Server server, IFilterProvider filter, CarbonConverter<Server> read)
        {
            var node = new CarbonObject(server.Name, typeof(Server));
            ProviderExtractBase.LoadObject(server, node, read, filter, new Reporter(), new ReferenceResolver(), 0, 1);
            return node;
        }

        private static ICarbonObject Child(ICarbonObject node, params string[] path)
        {
            return path.Aggregate(node, (n, name) => n.SingleOrDefault(c => c.ObjectName == name));
        }

        // The provider's reader starts with the tree root, whose constructor checks the licence: it refuses here.
        [Fact]
        public void ReaderStopsAtTheLicenceCheckOfTheTreeRoot()
        {
            SalesServer("SsasLicence").Dispose();
            var reader = new SsasReader("SsasLicence", null, Guid.NewGuid());
            var refusal = Record.Exception(() => reader.ReadObjects());
            Assert.True(refusal is LicenseException || refusal is InvalidOperationException, refusal?.ToString());
            Assert.Contains("CarbonObjectRoot..ctor", refusal.StackTrace);
        }

        // Behind the root: the server's extractor reads the cube with its dimension and measures into the tree.
        [Fact]
        public void CubeWithDimensionsAndMeasuresIsExtracted()
        {
            var tree = Read(SalesServer("SsasCube"), null, AmoServer.Read);

            var database = Child(tree, "Databases", "Sales");
            Assert.Equal(typeof(Database).FullName, database.ObjectType);
            Assert.NotNull(Child(database, "Dimensions", "Date"));
            var cube = Child(database, "Cubes", "SalesCube");
            Assert.NotNull(Child(cube, "Dimensions", "Date"));
            var measure = Child(cube, "MeasureGroups", "Sales", "Measures", "Amount");
            Assert.Equal(typeof(Measure).FullName, measure.ObjectType);
            Assert.Equal("Amount", measure.Properties.Single(p => p.PropertyKey == "Name").Value);
        }

        // A type the filter names is left out of the tree; the rest is still read.
        [Fact]
        public void TypeFilterLeavesOutTheFilteredType()
        {
            var filter = new SessionFilterProvider();
            filter.AddObjectFilter(typeof(Dimension).FullName, false);

            var database = Child(Read(SalesServer("SsasFilter"), filter, AmoServer.Read), "Databases", "Sales");

            Assert.Null(Child(database, "Dimensions", "Date"));
            Assert.NotNull(Child(database, "Cubes", "SalesCube", "MeasureGroups", "Sales", "Measures", "Amount"));
        }

        // Two versions of one database, read by the provider, compare into the expected differences.
        [Fact]
        public void TwoVersionsOfADatabaseCompareIntoTheirDifferences()
        {
            var newer = SalesServer("SsasVersion2");
            var cube = newer.Databases.Find("Sales").Cubes.Find("SalesCube");
            cube.MeasureGroups.Find("Sales").Measures.Add(new Measure("Quantity", "Quantity"));
            cube.Dimensions.Remove(cube.Dimensions.Find("Date"));
            cube.Description = "Sales by day";

            var left = Child(Read(SalesServer("SsasVersion1"), null, AmoServer.Read), "Databases", "Sales", "Cubes", "SalesCube");
            var right = Child(Read(newer, null, AmoServer.Read), "Databases", "Sales", "Cubes", "SalesCube");
            var result = new Comparer(left, right, new DefaultComparisonProvider(new SessionFilterProvider()), null).Compare();

            Assert.Equal(PairState.NotEqual, result.Properties.Single(p => p.PropertyKey == "Description").State);
            var pairs = result.ToDictionary(x => x.ObjectName);
            Assert.Equal(PairState.LeftOnly, pairs["Dimensions"].Single(x => x.ObjectName == "Date").State);
            var measures = pairs["MeasureGroups"].Single().Single(x => x.ObjectName == "Measures").ToDictionary(x => x.ObjectName);
            Assert.Equal(PairState.RightOnly, measures["Quantity"].State);
            Assert.Equal(PairState.Equal, measures["Amount"].State);
        }

        // The 2016 provider reads a Tabular database (compatibility level 1200 and up) as its model.
        [Fact]
        public void TabularDatabaseIsReadAsItsModel()
        {
            var server = SalesServer("SsasTabular");
            var database = server.Databases.Add(new Database("Finance", "Finance") { ModelType = ModelType.Tabular, CompatibilityLevel = 1200 });
            var table = new Tabular.Table { Name = "Ledger" };
            table.Columns.Add(new Tabular.DataColumn { Name = "Account" });
            table.Measures.Add(new Tabular.Measure { Name = "Balance", Expression = "SUM(Ledger[Amount])" });
            database.Model.Tables.Add(table);

            var tree = Read(server, null, Amo2016.AmoServer.Read);

            var model = Child(tree, "Databases", "Finance");
            Assert.Equal(typeof(Tabular.Model).FullName, model.ObjectType);
            Assert.NotNull(Child(model, "Tables", "Ledger", "Columns", "Account"));
            Assert.Equal("SUM(Ledger[Amount])", Child(model, "Tables", "Ledger", "Measures", "Balance").Properties.Single(p => p.PropertyKey == "Expression").Value);
            Assert.NotNull(Child(tree, "Databases", "Sales", "Cubes", "SalesCube"));
        }

        // The 2016 provider masks the password of the server's connection string, also where a space stands before the equals sign.
        [Fact]
        public void ServerPasswordIsMaskedInTheConnectionString()
        {
            var server = new Server();
            server.Connect("Data Source=SsasPassword;User ID=reader;Password = Secret1");

            var connectionString = Read(server, null, Amo2016.AmoServer.Read).Properties.GetString("ConnectionString");

            Assert.DoesNotContain("Secret1", connectionString);
            Assert.Contains("****", connectionString);
        }

        // A calculated measure whose expression names a member with an apostrophe and ends in nested calls: the scan of
        // the cube script splits off its properties and stops at the semicolon. (The path lookup that follows the scan
        // begins at the licence check, so the scan is called itself.)
        [Fact]
        public void CalculatedMeasureScriptSplitsIntoExpressionAndProperties()
        {
            var scan = typeof(CalculatedMeasureExtractor).GetMethod("ScanForwardToEndOfMemberExpression", BindingFlags.NonPublic | BindingFlags.Static);

            var segments = (IEnumerable<string>)scan.Invoke(null, new object[] { new StringBuilder("ROUND(ABS([Measures].[Bob's Amount])), FORMAT_STRING = \"#,0\"; CREATE MEMBER x"), 0 });

            Assert.Equal(new[] { "ROUND(ABS([Measures].[Bob's Amount]))", " FORMAT_STRING = \"#,0\"" }, segments.ToArray());
        }

        // The editor's check: an on-premises server needs only its name; Azure without integrated sign-in also needs a user.
        [Fact]
        public void ConnectionParametersAreValidatedByLocation()
        {
            Assert.True(ParameterHelper.Validate(Ssas2016LocationType.OnPremises, "srv", null, false).IsValid);
            Assert.False(ParameterHelper.Validate(Ssas2016LocationType.Azure, "srv", null, false).IsValid);
            Assert.True(ParameterHelper.Validate(Ssas2016LocationType.Azure, "srv", null, true).IsValid);
        }
    }
}
