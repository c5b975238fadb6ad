using System.Xml.Serialization;

namespace Garvibex.SchemaEngine.Filtering
{
    /// <summary>
    /// Serializes a ObjectTypeFilterPredicate through its own IXmlSerializable members.
    /// </summary>
    internal sealed class ObjectTypeFilterPredicateSerializer : XmlSerializer
    {
        public ObjectTypeFilterPredicateSerializer()
            : base(typeof(ObjectTypeFilterPredicate))
        {
        }
    }
}
