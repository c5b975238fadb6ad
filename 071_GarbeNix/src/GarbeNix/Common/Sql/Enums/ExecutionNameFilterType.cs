namespace GarbeNix.Common.Sql.Enums
{
    /// <summary>
    /// Enumeration of SQL Server Agent job attribute filter types.
    /// </summary>
    public enum ExecutionNameFilterType
    {
        /// <summary>
        /// Indicates the filter checks if the SQL Server Agent job attribute contains '{match-value}'.
        /// </summary>
        Contains,

        /// <summary>
        /// Indicates the filter checks if the SQL Server Agent job attribute starts with '{match-value}'.
        /// </summary>
        StartsWith,

        /// <summary>
        /// Indicates the filter checks if the SQL Server Agent job attribute ends with '{match-value}'.
        /// </summary>
        EndsWidth,

        /// <summary>
        /// Indicates the filter checks if the SQL Server Agent job attribute does not contain '{match-value}'.
        /// </summary>
        DoesNotContain,

        /// <summary>
        /// Indicates the filter checks if the SQL Server Agent job attribute does not start with '{match-value}'.
        /// </summary>
        DoesNotStartWith,

        /// <summary>
        /// Indicates the filter checks if the SQL Server Agent job attribute does not end with '{match-value}'.
        /// </summary>
        DoesNotEndWith,
    }
}
