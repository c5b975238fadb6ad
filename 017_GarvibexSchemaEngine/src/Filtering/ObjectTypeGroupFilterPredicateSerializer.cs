using System.Xml.Serialization;

namespace Garvibex.SchemaEngine.Filtering
{
    /// <summary>
    /// Serializes a ObjectTypeGroupFilterPredicate through its own IXmlSerializable members.
    /// </summary>
    internal sealed class ObjectTypeGroupFilterPredicateSerializer : XmlSerializer
    {
        public ObjectTypeGroupFilterPredicateSerializer()
            : base(typeof(ObjectTypeGroupFilterPredicate))
        {
        }
    }
}
