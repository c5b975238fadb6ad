/*
 * Kinds of data space, such as filegroup or partition scheme; None is 0.
 */
using System;

namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    [Serializable()]
    public enum DataSpaceType
    {
        None,
        Filegroup,
        PartitionScheme,
        FilestreamDataFilegroup,
        MemoryOptimizedDataFilegroup
    }
}
