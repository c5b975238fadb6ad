/*
 * Enumerates durability settings; each member carries, through its Sql attribute, the SQL keyword
 * it maps to.
 */
using System;

using GarbeNix.Common.Sql.Attributes;

namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    [Serializable]
    public enum DurabilityType
    {
        [Sql("SCHEMA_AND_DATA")]
        SchemaAndData = 0,
        [Sql("SCHEMA_ONLY")]
        SchemaOnly = 1
    }
}
