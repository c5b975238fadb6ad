using System.Xml.Serialization;

namespace Garvibex.SchemaEngine.Filtering
{
    /// <summary>
    /// Serializes a TextFilterPredicate through its own IXmlSerializable members.
    /// </summary>
    internal sealed class TextFilterPredicateSerializer : XmlSerializer
    {
        public TextFilterPredicateSerializer()
            : base(typeof(TextFilterPredicate))
        {
        }
    }
}
