/*
 * Enumerates distribution kinds, each member tagged by its Sql attribute with the SQL keyword it
 * maps to.
 */
using GarbeNix.Common.Sql.Attributes;

namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    public enum DistributionType
    {
        [Sql("SHARDED")]
        Sharded = 0,
        [Sql("REPLICATED")]
        Replicated = 1,
        [Sql("ROUND_ROBIN")]
        RoundRobin = 2
    }
}
