namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    /// <summary>
    /// Denotes whether and how a column is generated always.
    /// </summary>
    public enum GeneratedAlwaysType
    {
        /// <summary>
        /// Not generated always.
        /// </summary>
        None,
        /// <summary>
        /// The column is generated always as row start.
        /// </summary>
        AsRowStart,
        /// <summary>
        /// The column is generated always as row end.
        /// </summary>
        AsRowEnd
    }
}
