using System.Xml.Serialization;

namespace Garvibex.SchemaEngine.Filtering
{
    /// <summary>
    /// Serializes a CompoundFilter through its own IXmlSerializable members.
    /// </summary>
    internal sealed class CompoundFilterSerializer : XmlSerializer
    {
        public CompoundFilterSerializer()
            : base(typeof(CompoundFilter))
        {
        }
    }
}
