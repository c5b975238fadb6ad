using GarbeNix.LegiTest.Core.Helper;
using Xunit;

namespace GarbeNix.LegiTest.Core.Tests
{
    public class XmlComparisonTests
    {
        [Fact]
        public void DifferingValueFailsWithItsPath()
        {
            var result = new XmlComparer("<a><b x=\"1\">t</b></a>", "<a><b x=\"2\">t</b></a>", null, null, null, null, false, false).CompareXml();

            Assert.False(result.Succeeded);
            Assert.Contains("/a/b[1]/@x", result.Message);
        }

        [Fact]
        public void AttributeOrderAndWhitespaceCanBeIgnored()
        {
            var expected = "<a><b x=\"1\" y=\"2\">t</b></a>";
            var actual = "<a>\n  <b y=\"2\" x=\"1\"> t </b>\n</a>";

            Assert.True(new XmlComparer(expected, actual, null, null, null, null, true, true).CompareXml().Succeeded);
            Assert.False(new XmlComparer(expected, actual, null, null, null, null, false, false).CompareXml().Succeeded);
        }
    }
}
