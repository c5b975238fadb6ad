using GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.QueryConverters;
using Xunit;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Tests
{
    // The Advanced Lookup Cache editor turns its filter text into the SQL condition it saves.
    public class TelerikToSqlQueryConverterTests
    {
        [Fact]
        public void EveryTextOperatorInTheFilterBecomesALikeCondition()
        {
            var sql = new TelerikToSqlQueryConverter().ConvertToSqlQuery("(Name StartsWith ab) AND (City EndsWith yz)");

            Assert.Equal("(Name  LIKE 'ab%') AND (City  LIKE '%yz')", sql);
        }

        [Fact]
        public void AContainedInCheckReadFromAnInListIsSavedAsThatList()
        {
            var sql = new TelerikToSqlQueryConverter().ConvertToSqlQuery("(Name IsContainedIn 'a','b') AND (City IsNotContainedIn 'x')");

            Assert.Equal("(Name  IN ('a','b')) AND (City  NOT IN ('x'))", sql);
        }
    }
}
