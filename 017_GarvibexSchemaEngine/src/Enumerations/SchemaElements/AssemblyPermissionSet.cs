/*
 * Assembly permission sets, each with its SQL keyword; Safe is pinned to 1, so ExternalAccess is 2
 * and Unsafe is 3.
 */
using System;
using GarbeNix.Common.Sql.Attributes;

namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    [Serializable()]
    public enum AssemblyPermissionSet
    {
        [Sql("SAFE")]
        Safe = 1,
        [Sql("EXTERNAL_ACCESS")]
        ExternalAccess,
        [Sql("UNSAFE")]
        Unsafe
    }
}
