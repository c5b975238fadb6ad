namespace GarbeNix.Common.Sql.Execution
{
    using System;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// Represents a server environment.
    /// </summary>
    [Serializable]
    public class ServerEnvironmentSettings
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ServerEnvironmentSettings" /> class.
        /// </summary>
        public ServerEnvironmentSettings()
        {
            // These defaults apply only through this constructor; AnsiDefaults,
            // ImplicitTransactions, NoCount, NoExec, ParseOnly and the statistics options stay
            // false.
            AnsiNullDefaultOn = true;
            AnsiNulls = true;
            AnsiWarnings = true;
            AnsiPadding = true;
            QuotedIdentifier = true;
            // -1 is kept as the lock timeout default, a value the server treats as waiting without
            // limit.
            LockTimeout = -1;
            DeadlockPriority = DeadlockPriority.Normal;
            TransactionIsolationLevel = TransactionIsolationLevel.ReadCommitted;
            ArithAbort = true;
            ConcatNullYieldsNull = true;
            // The largest int is used so text/ntext values are not cut short by default.
            TextSize = Int32.MaxValue;
            // With this true the settings are applied after each connection opens; clearing it
            // leaves the server's own defaults.
            SetEnvironmentSettingsOnConnect = true;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the ANSI defaults.
        /// </summary>
        /// <value><c>true</c> if [ANSI defaults]; otherwise, <c>false</c>.</value>
        public bool AnsiDefaults { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the new columns allow null.
        /// </summary>
        /// <value><c>true</c> if [ANSI null default on]; otherwise, <c>false</c>.</value>
        public bool AnsiNullDefaultOn { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the comparing to a null gives unknown.
        /// </summary>
        /// <value><c>true</c> if [ANSI nulls]; otherwise, <c>false</c>.</value>
        public bool AnsiNulls { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the columns are padded to the same size.
        /// </summary>
        /// <value><c>true</c> if [ANSI padding]; otherwise, <c>false</c>.</value>
        public bool AnsiPadding { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether a warning is issued, for
        /// aggregate functions that ignore nulls or when an INSERT or UPDATE
        /// statement attempts, to insert a null value into a column where the
        /// column does not allow nulls.
        /// </summary>
        /// <value><c>true</c> if [ANSI warnings]; otherwise, <c>false</c>.</value>
        public bool AnsiWarnings { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether an error is returned when a query causes
        /// a multiplication overflow or a division by zero.
        /// </summary>
        /// <value><c>true</c> if [arith abort]; otherwise, <c>false</c>.</value>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Arith", Justification = "As per SQL Server.")]
        public bool ArithAbort { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [concat null yields null].
        /// </summary>
        /// <value>
        ///     <c>true</c> if [concat null yields null]; otherwise, <c>false</c>.
        /// </value>
        public bool ConcatNullYieldsNull { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether cursor closes on commit.
        /// </summary>
        /// <value><c>true</c> if [cursor close on commit]; otherwise, <c>false</c>.</value>
        public bool CursorCloseOnCommit { get; set; }

        /// <summary>
        /// Gets or sets the deadlock priority.
        /// </summary>
        /// <value>The deadlock priority.</value>
        public DeadlockPriority DeadlockPriority { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether implicit transaction starts.
        /// </summary>
        /// <value><c>true</c> if [executes in transactions]; otherwise, <c>false</c>.</value>
        public bool ImplicitTransactions { get; set; }

        /// <summary>
        /// Gets or sets the lock timeout (how long, in milliseconds, the query
        /// will wait before it times out).
        /// </summary>
        /// <value>The lock timeout.</value>
        public int LockTimeout { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the number of rows returned
        /// is printed.
        /// </summary>
        /// <value><c>true</c> if [no count]; otherwise, <c>false</c>.</value>
        public bool NoCount { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the connection will
        /// compile but not execute the SQL inside of it.
        /// </summary>
        /// <value><c>true</c> if [no execute]; otherwise, <c>false</c>.</value>
        public bool NoExec { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the connection will
        /// parse the SQL inside of it but not execute it.
        /// </summary>
        /// <value><c>true</c> if [parse only]; otherwise, <c>false</c>.</value>
        public bool ParseOnly { get; set; }

        /// <summary>
        /// Gets or sets the query governor cost limit which is a  limit
        /// on the cost of a query above which the query will not run.
        /// </summary>
        /// <value>The query governor cost limit.</value>
        public int QueryGovernorCostLimit { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether literal quotation
        /// marks can mean an identifier.
        /// </summary>
        /// <value><c>true</c> if [quoted identifier]; otherwise, <c>false</c>.</value>
        public bool QuotedIdentifier { get; set; }

        /// <summary>
        /// Gets or sets the connection's row count limit.
        /// </summary>
        /// <value>The row count limit.</value>
        public int RowCount { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the environment settings should be set after
        /// a connection has been opened.
        /// </summary>
        /// <value>
        ///     <c>true</c> if [set environment settings on connect]; otherwise, <c>false</c>.
        /// </value>
        public bool SetEnvironmentSettingsOnConnect { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the connection will show the
        /// estimated query plan as well as executing the query.
        /// </summary>
        /// <value><c>true</c> if [showplan text]; otherwise, <c>false</c>.</value>
        public bool ShowPlanText { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the connection will show
        /// statistics about how much input and output disk activity a query generated.
        /// </summary>
        /// <value><c>true</c> if [statistics io]; otherwise, <c>false</c>.</value>
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "Io", Justification = "As per SQL Server.")]
        public bool StatisticsIo { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the connection will show
        /// statistics about how long the query took to execute.
        /// </summary>
        /// <value><c>true</c> if [statistics time]; otherwise, <c>false</c>.</value>
        public bool StatisticsTime { get; set; }

        /// <summary>
        /// Gets or sets the maximum length of text/ntext data returned by a SELECT statement.
        /// </summary>
        /// <value>The maximum length of text/ntext data returned by a SELECT statement.</value>
        public int TextSize { get; set; }

        /// <summary>
        /// Gets or sets the transaction isolation level.
        /// </summary>
        /// <value>The transaction isolation level.</value>
        public TransactionIsolationLevel TransactionIsolationLevel { get; set; }

        /// <summary>
        /// Clones this instance of <see cref="ServerEnvironmentSettings"/>.
        /// </summary>
        /// <returns>A cloned copy of this instance.</returns>
        public ServerEnvironmentSettings Clone()
        {
            // A shallow copy is enough because every member is a value type or enum, so the clone
            // shares no mutable state.
            return (ServerEnvironmentSettings)MemberwiseClone();
        }
    }
}
