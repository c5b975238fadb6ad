/*
 * Lists spatial index coordinate types with their SQL keywords; numbering starts at 1, so zero
 * matches no member.
 */
namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    using GarbeNix.Common.Sql.Attributes;

    [System.SerializableAttribute]
    public enum SpatialIndexCoordinateType
    {
        [SqlAttribute("GEOMETRY")]
        Geometry = 1,
        [SqlAttribute("GEOGRAPHY")]
        Geography
    }
}
