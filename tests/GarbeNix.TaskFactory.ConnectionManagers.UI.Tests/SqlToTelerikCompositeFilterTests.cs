using System.Linq;
using GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.QueryConverters;
using Telerik.Windows.Data;
using Xunit;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Tests
{
    // The Advanced Lookup Cache editor rebuilds its filter from the saved WHERE clause.
    public class SqlToTelerikCompositeFilterTests
    {
        [Fact]
        public void BetweenFollowedByAnotherConditionGivesTheRangeAndThatCondition()
        {
            var filters = SqlToTelerikCompositeFilter.ConvertSqlToFilter("SELECT * FROM Lookup WHERE Age BETWEEN 1 AND 5 AND Name = 'abc'");

            var range = Assert.IsType<CompositeFilterDescriptor>(filters[0]);
            Assert.Equal(new[] { "Age", "Age" }, range.FilterDescriptors.Cast<FilterDescriptor>().Select(f => f.Member).ToArray());
            var name = Assert.IsType<FilterDescriptor>(filters[1]);
            Assert.Equal("Name", name.Member);
            Assert.Equal(2, filters.Count);
        }

        [Fact]
        public void GroupFollowedByAnotherConditionIsAddedOnce()
        {
            var filters = SqlToTelerikCompositeFilter.ConvertSqlToFilter("SELECT * FROM Lookup WHERE (Name = 'abc' OR Name = 'xyz') AND Age > 5");

            var group = Assert.IsType<CompositeFilterDescriptor>(filters[0]);
            Assert.Equal(new object[] { "'abc'", "'xyz'" }, group.FilterDescriptors.Cast<FilterDescriptor>().Select(f => f.Value).ToArray());
            Assert.Equal("Age", Assert.IsType<FilterDescriptor>(filters[1]).Member);
            Assert.Equal(2, filters.Count);
        }

        [Fact]
        public void EachFunctionStyleBetweenKeepsItsOwnBounds()
        {
            var filters = SqlToTelerikCompositeFilter.ConvertSqlToFilter("SELECT * FROM Lookup WHERE Age between(1,5) AND Size between(10,20)");

            var bounds = filters.Cast<CompositeFilterDescriptor>()
                .Select(c => string.Join("-", c.FilterDescriptors.Cast<FilterDescriptor>().Select(f => f.Value))).ToArray();
            Assert.Equal(new[] { "1-5", "10-20" }, bounds);
        }

        [Fact]
        public void InAndNotInListsBecomeContainedInChecksOnTheWholeList()
        {
            var filters = SqlToTelerikCompositeFilter.ConvertSqlToFilter("SELECT * FROM Lookup WHERE Name IN ('a','b') AND City NOT IN ('x')");

            var conditions = filters.Cast<FilterDescriptor>().Select(f => f.Member + " " + f.Operator + " " + f.Value).ToArray();
            Assert.Equal(new[] { "Name IsContainedIn 'a','b'", "City IsNotContainedIn 'x'" }, conditions);
        }
    }
}
