using GarbeNix.CarbonFramework;
using Xunit;

namespace GarbeNix.CarbonFramework.Tests
{
    /// <summary>
    /// Object paths, which filters and references store. Parsing and selecting with the path
    /// language builds the PathGrammar, whose constructor runs the licence check (it refuses here).
    /// </summary>
    public class PathTests
    {
        [Fact]
        public void ObjectPathQuotesNamesWithPathCharacters()
        {
            var database = new CarbonObject("Sales", "Database");
            var tables = new CarbonObject("Tables", "Folder");
            database.Add(tables);
            var table = new CarbonObject("Order \"Lines\"/2024", "Table");
            tables.Add(table);

            Assert.Equal("/Tables/\"Order \"\"Lines\"\"/2024\"", table.GetObjectPath());
            Assert.Equal("/.", database.GetObjectPath());
        }
    }
}
