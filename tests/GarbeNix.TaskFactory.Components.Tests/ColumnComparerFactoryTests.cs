using System.Data;
using GarbeNix.TaskFactory.Components.ColumnComparers;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class ColumnComparerFactoryTests
    {
        [Fact]
        public void Int16KeysOfTheSameTypeAreCompared()
        {
            var table = new DataTable();
            table.Columns.Add("Key", typeof(short));
            var one = table.Rows.Add((short)1);
            var two = table.Rows.Add((short)2);

            var comparer = ColumnComparerFactory.CreateComparer(typeof(short).Name, typeof(short).Name, 0, 0);

            Assert.Equal(0, comparer.Compare(one, one));
            Assert.True(comparer.Compare(one, two) < 0);
        }
    }
}
