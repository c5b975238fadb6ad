using System.Xml.Serialization;

namespace Garvibex.SchemaEngine.Filtering
{
    /// <summary>
    /// Serializes a RootFilter through its own IXmlSerializable members.
    /// </summary>
    internal sealed class RootFilterSerializer : XmlSerializer
    {
        public RootFilterSerializer()
            : base(typeof(RootFilter))
        {
        }
    }
}
