namespace BatchRunner
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Globalization;
    using System.Text;
    using GarbeNix.Common.Sql.Batching;

    /// <summary>
    /// A context that can be used to provide information about what happened during execution of a SQL
    /// text.
    /// </summary>
    internal class BatchOutputLog
    {
        /// <summary>
        /// Backing field for <see cref="UseBatchBanners"/>.
        /// </summary>
        private readonly bool _useBatchBanners;

        /// <summary>
        /// The arguments of the last completed statement, kept so that a statement is not reported twice.
        /// </summary>
        private StatementCompletedEventArgs _lastStatementArgs;

        /// <summary>
        /// Backing field for <see cref="BatchSeparator"/>.
        /// </summary>
        private string _batchSeparator;

        /// <summary>
        /// Backing field for <see cref="ConnectionDetails"/>.
        /// </summary>
        private string _connectionDetails;

        /// <summary>
        /// Backing field for <see cref="Sql"/>.
        /// </summary>
        private string _sql;

        /// <summary>
        /// Contains the text that describes what happened to the SQL that was executed.
        /// </summary>
        private readonly StringBuilder _executionStrings = new StringBuilder(1024);

        /// <summary>
        /// Initializes a new instance of the <see cref="BatchOutputLog" /> class.
        /// </summary>
        /// <param name="sql">The SQL.</param>
        /// <param name="lineNumberOffset">The line number offset.</param>
        /// <param name="batchSeparator">The batch separator.</param>
        /// <param name="connectionDetails">The connection details.</param>
        /// <param name="rowLimit">The row limit.</param>
        /// <param name="useBatchBanners">if set to <c>true</c> [use batch banners].</param>
        /// <param name="executionTimeout">The execution timeout.</param>
        /// <param name="destroySqlConnectionInThread">if set to <c>true</c> [destroy SQL connection in thread].</param>
        /// <param name="testMode">if set to <c>true</c> [test mode].</param>
        public BatchOutputLog(string sql, int lineNumberOffset, string batchSeparator, string connectionDetails, int rowLimit, bool useBatchBanners, int executionTimeout, bool destroySqlConnectionInThread, bool testMode)
        {
            // Only the line cap in AddExecutionStringsLine bounds the log; these values are stored
            // without checks.
            Sql = sql;
            LineNumberOffset = lineNumberOffset;
            BatchSeparator = batchSeparator;
            ConnectionDetails = connectionDetails;
            RowLimit = rowLimit;
            _useBatchBanners = useBatchBanners;
            ExecutionTimeout = executionTimeout;
            DestroySqlConnectionInThread = destroySqlConnectionInThread;
            TestMode = testMode;
        }

        /// <summary>
        /// Gets or sets the batch separator.
        /// </summary>
        public string BatchSeparator
        {
            get { return _batchSeparator; }
            set { _batchSeparator = value; }
        }

        /// <summary>
        /// Gets the connection details.
        /// </summary>
        public string ConnectionDetails
        {
            get { return _connectionDetails; }
            private set { _connectionDetails = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the thread will abandon the connection immediately.
        /// </summary>
        /// <value><c>true</c> if [destroy SQL connection in thread]; otherwise, <c>false</c>.</value>
        public bool DestroySqlConnectionInThread { get; set; }

        /// <summary>
        /// Gets the execution timeout.
        /// </summary>
        public int ExecutionTimeout { get; private set; }

        /// <summary>
        /// Gets the line number offset.
        /// </summary>
        public int LineNumberOffset { get; private set; }

        /// <summary>
        /// Gets a value that represents the execution string buffer that this instance maintains.
        /// </summary>
        public string Output
        {
            get { return _executionStrings.ToString(); }
        }

        /// <summary>
        /// Gets a value representing the limit of rows to return per query.
        /// </summary>
        public int RowLimit { get; private set; }

        /// <summary>
        /// Gets the SQL being executed.
        /// </summary>
        public string Sql
        {
            get { return _sql; }
            private set { _sql = value; }
        }

        /// <summary>
        /// Gets a value indicating if we are testing any constructs.
        /// </summary>
        public bool TestMode { get; private set; }

        /// <summary>
        /// Adds information to the SQL execution context for the end of a batch.
        /// </summary>
        /// <param name="batchNumber">The batch number.</param>
        /// <param name="batchMilliseconds">The batch milliseconds.</param>
        /// <param name="failed">if set to <c>true</c> [failed].</param>
        /// <param name="currentRepitition">The current repitition.</param>
        /// <param name="repetitionCount">The repetition count.</param>
        internal void AddEndOfBatch(int batchNumber, long batchMilliseconds, bool failed, int currentRepitition, int repetitionCount)
        {
            if (_useBatchBanners)
            {
                // Milliseconds become seconds with three decimals; for example 1234 ms gives 1.234
                // in the current culture.
                float seconds = batchMilliseconds / 1000.0f;
                string endMessage = String.Format(CultureInfo.CurrentCulture,
                                                        failed ? GridResources.SqlExecutionContextInfo_EndOfBatchFailed :
                                                            GridResources.SqlExecutionContextInfo_EndOfBatch,
                                                        BatchRepetitionString(batchNumber, currentRepitition, repetitionCount),
                                                        seconds.ToString("N3", CultureInfo.CurrentCulture));

                // The dashes match the message length so the banner underlines it exactly.
                string endBannerLine = new string('-', endMessage.Length);

                // A blank line precedes each banner to set it apart from the previous output.
                AddExecutionStringsLine(String.Empty);
                AddExecutionStringsLine(endMessage);
                AddExecutionStringsLine(endBannerLine);
            }
        }

        /// <summary>
        /// Into the string that represents the start of a batch into the
        /// execution log that this instance maintains.
        /// </summary>
        /// <param name="batch">The batch.</param>
        /// <param name="batchNumber">The batch number.</param>
        /// <param name="currentRepitition">The current repitition.</param>
        /// <param name="repetitionCount">The repetition count.</param>
        internal void AddStartOfBatch(ParsedBatch batch, int batchNumber, int currentRepitition, int repetitionCount)
        {
            if (_useBatchBanners)
            {
                string startingBatchMessage = String.Format(CultureInfo.CurrentCulture,
                                                            GridResources.SqlExecutionContextInfo_StartOfBatch,
                                                            BatchRepetitionString(batchNumber, currentRepitition, repetitionCount),
                                                            batch.StartLineNumber);

                string startingBatchBanner = new string('-', startingBatchMessage.Length);

                AddExecutionStringsLine(String.Empty);
                AddExecutionStringsLine(startingBatchMessage);
                AddExecutionStringsLine(startingBatchBanner);
            }
        }

        /// <summary>
        /// Registers a message printed by the server.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="SqlInfoMessageEventArgs"/> instance containing the event data.</param>
        internal void InfoMessageHandler(object sender, SqlInfoMessageEventArgs e)
        {
            // Every server message is logged in arrival order, between the batch banners.
            AddExecutionStringsLine(e.Message);
        }

        /// <summary>
        /// Handler for messages off the server having STATISTICS ON set.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="StatementCompletedEventArgs"/> instance containing the event data.</param>
        internal void StatementCompletedHandler(object sender, StatementCompletedEventArgs e)
        {
            /* The same arguments may be reported more than once, so the last ones are kept
             * to avoid counting a statement twice. */

            if (e != _lastStatementArgs)
            {
                // Equality here is reference identity, so only a repeat of the same arguments
                // object is skipped; a new object with the same count is still logged.
                AddExecutionStringsLine(String.Format(CultureInfo.CurrentCulture,
                                                      GridResources.SqlFileExecutionContextInfo_RowsAffected, e.RecordCount));
                AddExecutionStringsLine(String.Empty);

                _lastStatementArgs = e;
            }
        }

        private static string BatchRepetitionString(int batchNumber, int currentRepitition, int repetitionCount)
        {
            // One run or fewer shows just the batch number; otherwise the zero-based repetition is
            // shown from one, so batch 3, repetition 0 of 2 gives "3 (1 / 2)".
            if (repetitionCount <= 1)
            {
                return batchNumber.ToString(CultureInfo.InvariantCulture);
            }
            else
            {
                int humanReadableCurrentRepitition = currentRepitition + 1;
                return batchNumber.ToString(CultureInfo.InvariantCulture) + " (" + humanReadableCurrentRepitition.ToString(CultureInfo.InvariantCulture) + " / " + repetitionCount.ToString(CultureInfo.InvariantCulture) + ")";
            }
        }

        /// <summary>
        /// Adds the execution strings line.
        /// </summary>
        /// <param name="text">The text.</param>
        private void AddExecutionStringsLine(string text)
        {
            // prevent the result strings from exceeding the 10mb limit
            const int maxExecutionStringsLength = 10485760;

            // The cap is 10485760 characters (10 × 1024 × 1024), checked before the append, so a
            // single long line can push past it; once reached, every later line is dropped
            // silently.
            if (_executionStrings.Length < maxExecutionStringsLength)
            {
                _executionStrings.AppendLine(text);
            }
        }
    }
}
