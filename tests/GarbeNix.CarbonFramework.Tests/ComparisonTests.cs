using System;
using System.Linq;
using GarbeNix.CarbonFramework;
using Xunit;

namespace GarbeNix.CarbonFramework.Tests
{
    /// <summary>
    /// Comparison of two object trees. The trees are built from CarbonObject nodes below the root
    /// (CarbonObjectRoot's constructor runs the licence check, which refuses here).
    /// </summary>
    public class ComparisonTests
    {
        private static CarbonObject Database(int rowCount, bool withViews, bool withProcedure)
        {
            var database = new CarbonObject("Sales", "Database");
            var tables = new CarbonObject("Tables", "Folder");
            database.Add(tables);
            var orders = new CarbonObject("Orders", "Table");
            orders.Properties.Set("RowCount", rowCount);
            tables.Add(orders);
            if (withViews)
            {
                var views = new CarbonObject("Views", "Folder");
                database.Add(views);
                views.Add(new CarbonObject("Recent", "View"));
            }

            if (withProcedure)
            {
                database.Add(new CarbonObject("Cleanup", "Procedure"));
            }

            return database;
        }

        private static ICarbonComparisonPair Compare(CarbonObject left, CarbonObject right, FilterProvider filter)
        {
            return new Comparer(left, right, new DefaultComparisonProvider(filter), null).Compare();
        }

        [Fact]
        public void TwoTreesCompareIntoPairStates()
        {
            var result = Compare(Database(10, true, false), Database(12, false, true), new FilterProvider(Guid.Empty, false));

            Assert.Equal(PairState.Equal, result.ExclusiveState);
            Assert.Equal(PairState.NotEqual, result.State);
            var children = result.ToDictionary(x => x.ObjectName);
            Assert.Equal(PairState.LeftOnly, children["Views"].State);
            Assert.Equal(PairState.RightOnly, children["Cleanup"].State);
            var orders = children["Tables"].Single();
            Assert.Equal(PairState.NotEqual, orders.State);
            Assert.Equal(PairState.NotEqual, orders.Properties.Single().State);
            Assert.Equal(ChildContentStates.NotEqual | ChildContentStates.LeftOnly | ChildContentStates.RightOnly, result.ContentState);
        }

        [Fact]
        public void PathFilterRemovesBranch()
        {
            var filter = new FilterProvider(Guid.Empty, false);
            filter.AddObjectFilter("/Tables", "Orders", ExclusionState.Excluded, false);

            var result = Compare(Database(10, true, false), Database(12, true, false), filter);

            Assert.Empty(result.Single(x => x.ObjectName == "Tables"));
            Assert.Equal(PairState.Equal, result.State);
        }

        [Fact]
        public void SelectDescendentsReturnsTheObjectsTheFilterAccepts()
        {
            var filter = new FilterProvider(Guid.Empty, false);
            filter.AddObjectFilter("View", false);

            var selected = Database(10, true, false).SelectDescendents(filter).Select(x => x.ObjectName);

            Assert.Equal(new[] { "Sales", "Tables", "Orders", "Views" }, selected);
        }
    }
}
