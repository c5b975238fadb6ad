namespace GarbeNix.Common.Sql.Execution
{
    /// <summary>
    /// Defines various possible categories of timing intervals for sql code execution.  An execution on the client and an execution on the server can be categorized as network or execution times using this enumeration.
    /// </summary>
    public enum TimingCategory
    {
        /// <summary>
        /// The timing category is execution time.
        /// </summary>
        Execution,

        /// <summary>
        /// The timing category is network time.
        /// </summary>
        Network
    }
}
