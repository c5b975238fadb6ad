namespace Garvibex.SchemaEngine
{
    /// <summary>
    /// Code analysis rules named in SuppressMessage attributes, with their justifications.
    /// </summary>
    internal static class Rules
    {
        public const string AssignmentToReadonlyDeserializedProperties = "AssignmentToReadonlyDeserializedProperties";

        public const string AssignmentToReadonlyDeserializedPropertiesJustification = "The property is written by the XML serializer when a container is loaded.";
    }
}
