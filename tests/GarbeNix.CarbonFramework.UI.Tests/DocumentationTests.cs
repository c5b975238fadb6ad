using System;
using System.Collections.Generic;
using System.Linq;
using ComparisonDocumentation;
using GarbeNix.CarbonFramework;
using GarbeNix.DocumentGen;
using GarbeNix.DocumentGen.Renderers;
using Xunit;

namespace GarbeNix.CarbonFramework.UI.Tests
{
    /// <summary>
    /// Comparison documentation. The activity's constructor runs the licence check, which refuses
    /// here; the generator that the activity drives after the check is called directly.
    /// </summary>
    public class DocumentationTests
    {
        private static ComparisonDocumentRequest Request()
        {
            var left = new CarbonObject("Sales", "Database");
            var tables = new CarbonObject("Tables", "Folder");
            left.Add(tables);
            var orders = new CarbonObject("Orders", "Table");
            orders.Properties.Set("RowCount", 10);
            tables.Add(orders);
            var views = new CarbonObject("Views", "Folder");
            views.Add(new CarbonObject("Recent", "View"));
            left.Add(views);

            var right = new CarbonObject("Sales", "Database");
            var rightTables = new CarbonObject("Tables", "Folder");
            right.Add(rightTables);
            var rightOrders = new CarbonObject("Orders", "Table");
            rightOrders.Properties.Set("RowCount", 12);
            rightTables.Add(rightOrders);

            var pair = new Comparer(left, right, new DefaultComparisonProvider(new FilterProvider(Guid.Empty, false)), null).Compare();
            return new ComparisonDocumentRequest("Changes", new List<DocumentationOutput>(), pair, "Left", "left source", "Right", "right source");
        }

        [Fact]
        public void DocumentationActivityStopsAtTheLicenceCheck()
        {
            var refusal = Record.Exception(() => new ComparisonDocumentGenerationActivity(Request()));

            Assert.True(refusal is GarbeNix.Common.SoftSecure.Client.LicenseException || refusal is InvalidOperationException, refusal?.ToString());
            Assert.Contains("ClientLicenseManager", refusal.StackTrace);
        }

        [Fact]
        public void GeneratorMakesATopicForEachObjectButNotForChildrenOfOneSidedObjects()
        {
            var generator = new ComparisonPairDocumentGenerator(Enumerable.Empty<IRenderer>());
            int topicCount = 0, lastProgress = 0;
            generator.TopicCountCalculated += (s, e) => topicCount = e.PageCount;
            generator.ProgressChanged += (s, e) => lastProgress = e.PercentComplete;

            generator.Generate(Request());

            // Summary, Sales, Tables, Orders, Views; Recent is listed inside the left-only Views.
            Assert.Equal(5, topicCount);
            Assert.Equal(80, lastProgress);
        }
    }
}
