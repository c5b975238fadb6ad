using System.Collections.Generic;
using GarbeNix.TaskFactory.Components.Destinations.FactTable;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.LookupUpdateBuilders;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class SqlServerLookupUpdateBuilderTests
    {
        [Fact]
        public void AnInputColumnLeftOfTheOperatorJoinsOnTheTempTable()
        {
            Assert.Equal("update a set a.[CustomerKey] = b.[CustomerKey] from #Fact a left join DimCustomer b on  a.[CustomerCode] = [CustomerAlternateKey]",
                LookupUpdate("[Source].[CustomerCode] = [CustomerAlternateKey]"));
        }

        [Fact]
        public void TwoBetweenConditionsAreRewrittenEach()
        {
            Assert.Equal("update a set a.[CustomerKey] = b.[CustomerKey] from #Fact a left join DimCustomer b on b.[ValidFrom] between '2020-01-01' and '2020-12-31' And b.[ValidTo] between '2021-01-01' and '2021-12-31'",
                LookupUpdate("[ValidFrom] Between(#2020-01-01#, #2020-12-31#) And [ValidTo] Between(#2021-01-01#, #2021-12-31#)"));
        }

        /// <summary>The update statement of a lookup on DimCustomer that fills CustomerKey, with the given criteria.</summary>
        private static string LookupUpdate(string criteria)
        {
            var key = new DimensionColumn("CustomerKey", "", null) { Include = true };
            var lookup = new DimensionLookup("DimCustomer", "", criteria, new List<DimensionColumn> { key }, DimensionLookup.LookupFailureActionEnum.Fail);
            var mapping = new ColumnMapping { InputColumnID = key.ID, DestinationColumn = "CustomerKey" };
            return new SqlServerLookupUpdateBuilder(new Dictionary<string, string>()).GetLookupUpdateStatement("#Fact", lookup, new List<ColumnMapping> { mapping });
        }
    }
}
