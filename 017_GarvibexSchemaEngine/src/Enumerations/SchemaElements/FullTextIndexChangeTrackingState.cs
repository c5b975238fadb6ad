/*
 * Lists full-text index change tracking states, with None as the default zero value.
 */
namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    [System.SerializableAttribute]
    public enum FullTextIndexChangeTrackingState
    {
        None,
        Manual,
        Auto,
        Off
    }
}
