/*
 * Lists secondary XML index kinds, with None as the default zero value and no SQL tags on any
 * member.
 */
namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    [System.SerializableAttribute]
    public enum XmlIndexSecondaryType
    {
        None,
        PathSecondaryXmlIndex,
        ValueSecondaryXmlIndex,
        PropertySecondaryXmlIndex
    }
}
