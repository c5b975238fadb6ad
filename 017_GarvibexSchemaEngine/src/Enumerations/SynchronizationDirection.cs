/*
 * Direction of synchronization; LeftToRight is 0, the default value.
 */
using System;

namespace Garvibex.SchemaEngine.Enumerations
{
    [Serializable()]
    public enum SynchronizationDirection
    {
        LeftToRight,
        RightToLeft
    }
}
