using System.Linq;
using GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.QueryConverters;
using Telerik.Windows.Data;
using Xunit;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Tests
{
    // The Advanced Lookup Cache editor rebuilds its filter from the saved WHERE clause when no filter state was saved.
    public class FilterQueryTests
    {
        [Fact]
        public void WhereClauseBecomesOneDescriptorPerConditionJoinedByTheFirstOperator()
        {
            var filters = SqlToTelerikCompositeFilter.ConvertSqlToFilter("SELECT * FROM Lookup WHERE Name = 'abc' AND Age > 5");

            Assert.Equal(FilterCompositionLogicalOperator.And, filters.LogicalOperator);
            var descriptors = filters.Cast<FilterDescriptor>().ToList();
            Assert.Equal(2, descriptors.Count);
            Assert.Equal("Name", descriptors[0].Member);
            Assert.Equal(FilterOperator.IsEqualTo, descriptors[0].Operator);
            Assert.Equal("'abc'", descriptors[0].Value);
            Assert.Equal("Age", descriptors[1].Member);
            Assert.Equal(FilterOperator.IsGreaterThan, descriptors[1].Operator);
            Assert.Equal("5", descriptors[1].Value);
        }
    }
}
