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
        StorageObjectNavigation = 3,

        // The SQL editor's names for its first read of a database and for a later one whose saved
        // definitions the server's state implies: both are full reads that hand on definitions.
        Primary = Comparison,
        ServerImpliesSavedDefinition = Comparison
    }
}
