namespace GarbeNix.Common.Sql.Enums
{
    /// <summary>
    /// Represents the unit of measure type for execution date filtering.
    /// </summary>
    public enum ExecutionDateRangeUnitOfMeasure
    {
        /// <summary>
        /// Display Hours
        /// </summary>
        Hours,

        /// <summary>
        /// Display Days
        /// </summary>
        Days,

        /// <summary>
        /// Display Weeks
        /// </summary>
        Weeks,

        /// <summary>
        /// Display Months
        /// </summary>
        Months,

        /// <summary>
        /// Display Years
        /// </summary>
        Years,
    }
}
