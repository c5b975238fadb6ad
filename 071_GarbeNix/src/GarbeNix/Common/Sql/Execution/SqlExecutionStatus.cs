namespace GarbeNix.Common.Sql.Execution
{
    /// <summary>
    /// Defines various states a Sql Executor instance could be in at any given moment in time.
    /// </summary>
    public enum SqlExecutionStatus
    {
        /// <summary>
        /// The executor is idle.
        /// </summary>
        Idle = 0,

        /// <summary>
        /// The executor is in the process of canceling an executing sql statement.
        /// </summary>
        Canceling,

        /// <summary>
        /// The executor is in the process of executing a sql statement.
        /// </summary>
        Executing,

        /// <summary>
        /// The executor is reading results from the result set of an executing sql statement.
        /// </summary>
        ReadingResults,

        /// <summary>
        /// The executor is checking the syntax of a sql statement.
        /// </summary>
        CheckingSyntax
    }
}
