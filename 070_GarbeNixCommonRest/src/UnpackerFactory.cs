/*
 * Picks the unpacker for a response format: Json gets a JsonUnpacker, and every other format value
 * gets an XmlUnpacker.
 */
namespace GarbeNix.Common.Rest
{
    /// <summary>
    /// A factory for handling unpackers
    /// </summary>
    public static class UnpackerFactory
    {
        public static IUnpacker GetUnpacker(ApiReturnFormat format)
        {
            if (format == ApiReturnFormat.Json)
            {
                return new JsonUnpacker();
            }

            return new XmlUnpacker();
        }
    }
}
