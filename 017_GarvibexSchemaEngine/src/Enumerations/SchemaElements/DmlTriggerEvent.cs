/*
 * Enumerates the DML events a trigger can react to, each tagged with its SQL keyword.
 */
using System;

using GarbeNix.Common.Sql.Attributes;

namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    [Serializable]
    public enum DmlTriggerEvent
    {
        /// <summary>
        /// Numbering starts at 1, so a default zero value matches no member.
        /// </summary>
        [Sql("INSERT")]
        Insert = 1,
        [Sql("UPDATE")]
        Update = 2,
        [Sql("DELETE")]
        Delete = 3
    }
}
