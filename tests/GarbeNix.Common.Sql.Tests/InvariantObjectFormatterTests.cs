using Xunit;

namespace GarbeNix.Common.Sql.Tests
{
    public class InvariantObjectFormatterTests
    {
        [Fact]
        public void BinaryWithLeadingZeroBytesRoundTrips()
        {
            var data = new byte[] { 0x00, 0x0A, 0x05 };

            var text = InvariantObjectFormatter.GetFormattedString(data);

            Assert.Equal("0x000A05", text);
            Assert.Equal(data, (byte[])InvariantObjectFormatter.GetFormattedObject(text, typeof(byte[])));
        }
    }
}
