using System;
using System.ComponentModel;
using System.IO;
using System.Xml.Linq;
using GarbeNix.Common.Serialization;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.Assertions;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Schema;
using Xunit;

namespace GarbeNix.LegiTest.Core.Tests
{
    public class SuiteTests
    {
        [Fact]
        public void SuiteConstructionIsRefusedWithoutALicence()
        {
            // The licence check in the suite's constructor stays in force; the other tests begin behind it.
            var ex = Record.Exception(() => new TestSuite());
            Assert.NotNull(ex);
            Assert.True(ex is LicenseException || ex is InvalidOperationException, ex.GetType().FullName);
        }

        [Fact]
        public void QueryAssetActionAndAssertionReadBackFromTheirSuiteXml()
        {
            // The elements below a test, written by their own writers (as Test/TestGroup.ToXElement call them) and read
            // into instances made as the element catalog makes them. The group and test themselves can't be made under
            // Mono: their constructors parse WPF geometries.
            var query = new QueryAsset { Query = "SELECT COUNT(*) FROM Orders" };
            var action = new ExecuteQueryScalarAction { QueryAssetUniqueId = query.UniqueId, TargetResourceKey = "count", Timeout = 60, ExpectedType = typeof(long) };
            var assertion = new ScalarComparisonAssertion { ResourceKey = "count", ComparisonValue = "3", ComparisonType = ScalarComparisonType.Integer };

            var queryCopy = ReadBack(query, new QueryAsset());
            var actionCopy = ReadBack(action, new ExecuteQueryScalarAction());
            var assertionCopy = ReadBack(assertion, new ScalarComparisonAssertion());

            Assert.Equal(new object[] { query.UniqueId, "SELECT COUNT(*) FROM Orders" }, new object[] { queryCopy.UniqueId, queryCopy.Query });
            Assert.Equal(new object[] { query.UniqueId, "count", 60, typeof(long) },
                new object[] { actionCopy.QueryAssetUniqueId, actionCopy.TargetResourceKey, actionCopy.Timeout, actionCopy.ExpectedType });
            Assert.Equal(new object[] { "count", "3", ScalarComparisonType.Integer },
                new object[] { assertionCopy.ResourceKey, assertionCopy.ComparisonValue, assertionCopy.ComparisonType });
        }

        [Fact]
        public void FileReferenceWithoutAFormatKeepsItsFileName()
        {
            // A delimited file reference saved before any format was detected: its content holds no format.
            var asset = new DelimitedFileReferenceAsset { FileName = @"C:\data\orders.csv" };
            var content = new MemoryStream();
            asset.WriteContent(content);

            var copy = new DelimitedFileReferenceAsset();
            copy.FromXElement(XElement.Parse(asset.ToXElement().ToString()));
            copy.ReadContent(new MemoryStream(content.ToArray()));

            Assert.Equal(@"C:\data\orders.csv", copy.FileName);
        }

        private static T ReadBack<T>(T element, T copy) where T : IXElementSerializable
        {
            var xml = element.ToXElement().ToString();
            copy.FromXElement(XElement.Parse(xml));
            Assert.Equal(xml, copy.ToXElement().ToString());
            return copy;
        }
    }
}
