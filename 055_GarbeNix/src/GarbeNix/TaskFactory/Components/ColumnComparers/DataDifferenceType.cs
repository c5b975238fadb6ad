namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    /// <summary>
    /// Differences in data between two values
    /// </summary>
    public enum DataDifferenceType
    {
        /// <summary>
        /// Source Is Greater
        /// </summary>
        SourceIsGreater,

        /// <summary>
        /// Target Is Greater
        /// </summary>
        TargetIsGreater,

        /// <summary>
        /// None
        /// </summary>
        None
    }
}
