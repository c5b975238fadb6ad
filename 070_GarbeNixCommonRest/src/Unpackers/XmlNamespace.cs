namespace GarbeNix.Common.Rest.Unpackers
{
    /// <summary>
    /// A namespace prefix and its URI, for the XPath queries of an <see cref="XmlUnpacker"/>.
    /// </summary>
    public class XmlNamespace
    {
        public XmlNamespace(string prefix, string uri)
        {
            Prefix = prefix;
            Uri = uri;
        }

        public string Prefix { get; private set; }

        public string Uri { get; private set; }
    }
}
