/*
 * Three levels of support for alter generation, ordered by their numeric values.
 */
using System;

namespace Garvibex.SchemaEngine.Enumerations
{
    [Serializable]
    public enum AlterGenerationSupport
    {
        NotSupported = 0,
        Supported = 1,
        Extended = 2
    }
}
