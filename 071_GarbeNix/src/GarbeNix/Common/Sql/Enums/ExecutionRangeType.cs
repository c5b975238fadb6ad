namespace GarbeNix.Common.Sql.Enums
{
    /// <summary>
    /// Represents all possible SQL Server execution range types.
    /// </summary>
    public enum ExecutionRangeType
    {
        /// <summary>
        /// Unknown
        /// </summary>
        Unknown = 0,

        /// <summary>
        /// Retrieving the latest <see cref="ExecutionFilter.Value"/> of SQL Server execution history.
        /// </summary>
        LatestNumberOfExecutions,

        /// <summary>
        /// Retrieving the latest <see cref="ExecutionFilter.Value"/> <see cref="ExecutionFilter.UnitOfMeasure"/> of SQL Server execution history.
        /// </summary>
        LatestExecutionsByUnitOfTime,

        /// <summary>
        /// Retrieving SQL Server execution history for the range <see cref="ExecutionFilter.LowerDateTimeBoundary"/> and <see cref="ExecutionFilter.UpperDateTimeBoundary"/>.
        /// </summary>
        ExecutionsByDateRange
    }
}
