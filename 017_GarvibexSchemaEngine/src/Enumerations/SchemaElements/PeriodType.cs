namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    /// <summary>
    /// Denotes a periods type.
    /// </summary>
    public enum PeriodType
    {
        /// <summary>
        /// Not applicable.
        /// </summary>
        None,
        /// <summary>
        /// The period is a system time period.
        /// </summary>
        SystemTimePeriod
    }
}
