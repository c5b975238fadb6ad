using GarbeNix.LegiTest.Core.Schema;
using Xunit;

namespace GarbeNix.LegiTest.Core.Tests
{
    public class TestSuiteParameterSetTests
    {
        [Fact]
        public void ParameterWhoseValueHoldsATagExpandsOnce()
        {
            var set = new TestSuiteParameterSet();
            set.Parameters.Add(new TestSuiteParameter { Name = "server", Type = typeof(string), Value = "db01" });
            set.Parameters.Add(new TestSuiteParameter { Name = "source", Type = typeof(string), Value = "{{server}}.sales" });

            Assert.Equal("db01.sales", set.ExpandParametersAndEnvironmentVariables("{{source}}"));
        }
    }
}
