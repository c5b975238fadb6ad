/*
 * Permission states with plain implicit values: None 0, Deny 1, Revoke 2, Grant 3,
 * GrantWithGrantOption 4.
 */
using System;
using GarbeNix.Common.Sql.Attributes;
using GarbeNix.Common.Attributes;

namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    [Serializable()]
    public enum DatabasePermissionState
    {
        None,
        Deny,
        Revoke,
        Grant,
        GrantWithGrantOption
    }
}
