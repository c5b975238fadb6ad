using System;

namespace Garvibex.SchemaEngine.Enumerations
{
    /// <summary>
    /// Values are fixed explicitly; persisted or serialized data depends on them.
    /// </summary>
    [Serializable]
    public enum ContainerMode
    {
        Comparison = 0,
        Navigation = 1,
        DatabaseNavigation = 2,
        StorageObjectNavigation = 3
    }
}
