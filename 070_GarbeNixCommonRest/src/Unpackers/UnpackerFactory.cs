namespace GarbeNix.Common.Rest.Unpackers
{
    public static class UnpackerFactory
    {
        /// <summary>
        /// Xml gets the XmlUnpacker and String the StringUnpacker; Json and any unlisted value
        /// return a JsonUnpacker.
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
                    return new XmlUnpacker();
                default:
                    return new JsonUnpacker();
            }
        }
    }
}
