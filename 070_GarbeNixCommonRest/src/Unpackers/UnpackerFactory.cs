namespace GarbeNix.Common.Rest.Unpackers
{
    public static class UnpackerFactory
    {
        /// <summary>
        /// Json, Xml and any unlisted value all return a JsonUnpacker; only String gets its own
        /// unpacker.
        /// </summary>
        public static IUnpacker GetUnpacker(ApiReturnFormat format)
        {
            switch (format)
            {
                case ApiReturnFormat.Json:
                    return new JsonUnpacker();
                case ApiReturnFormat.String:
                    return new StringUnpacker();
                case ApiReturnFormat.Xml:
                    return new JsonUnpacker();
                default:
                    return new JsonUnpacker();
            }
        }
    }
}
