/*
 * Three container kinds; the default value 0 is DatabaseDirect, not Empty.
 */
using System;

namespace Garvibex.SchemaEngine.Enumerations
{
    [Serializable]
    public enum ContainerType
    {
        DatabaseDirect = 0,
        Snapshot = 1,
        Empty = 2
    }
}
