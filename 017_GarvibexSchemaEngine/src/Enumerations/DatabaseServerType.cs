/*
 * Kinds of database server; Unknown is 0, the default value.
 */
using System;

namespace Garvibex.SchemaEngine.Enumerations
{
    [Serializable()]
    public enum DatabaseServerType
    {
        Unknown,
        SqlServer
    }
}
