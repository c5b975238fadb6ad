namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    /// <summary>
    /// Denotes a tables data temporality.
    /// </summary>
    public enum TemporalType
    {
        /// <summary>
        /// No temporality.
        /// </summary>
        None,
        /// <summary>
        /// The table is a history table.
        /// </summary>
        HistoryTable,
        /// <summary>
        /// The table is a system versioned temporal table.
        /// </summary>
        SystemVersionedTemporalTable
    }
}
