/*
 * Lists spatial index grid densities with their SQL keywords; the members have the explicit values
 * 16, 64 and 256, so zero matches no member.
 */
namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    using GarbeNix.Common.Sql.Attributes;

    [System.SerializableAttribute]
    public enum SpatialIndexGridDensity
    {
        [SqlAttribute("LOW")]
        Low = 16,
        [SqlAttribute("MEDIUM")]
        Medium = 64,
        [SqlAttribute("HIGH")]
        High = 256
    }
}
