namespace GarbeNix.Common.Sql.Execution
{
    using System.Data;
    using System.Data.SqlClient;
    using System.Globalization;
    using System.Text;
    using Batching;
    using Properties;

    /// <summary>
    /// Gathers the text for one script run: server info messages, row counts and, when banners are
    /// on, start and end lines for each batch. Messages returns it all as one string.
    /// </summary>
    internal class SqlExecutionContextInfo
    {
        private readonly bool _useBatchBanners;

        private StatementCompletedEventArgs _eLast;

        private readonly StringBuilder _executionStrings = new StringBuilder(1024);

        /// <summary>
        /// Initializes a new instance of the <see cref="SqlExecutionContextInfo"/> class.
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
        public SqlExecutionContextInfo(string sql, int lineNumberOffset, string batchSeparator, string connectionDetails, int rowLimit, bool useBatchBanners, int executionTimeout, bool destroySqlConnectionInThread, bool testMode)
        {
            this.Sql = sql;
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
        /// Gets a value indicating whether [test mode].
        /// </summary>
        /// <value>
        /// <c>true</c> if [test mode]; otherwise, <c>false</c>.
        /// </value>
        public bool TestMode
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the line number offset.
        /// </summary>
        /// <value>
        /// The line number offset.
        /// </value>
        public int LineNumberOffset
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether [destroy SQL connection in thread].
        /// </summary>
        /// <value>
        /// <c>true</c> if [destroy SQL connection in thread]; otherwise, <c>false</c>.
        /// </value>
        public bool DestroySqlConnectionInThread
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the SQL.
        /// </summary>
        /// <value>
        /// The SQL.
        /// </value>
        public string Sql
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets or sets the batch separator.
        /// </summary>
        /// <value>
        /// The batch separator.
        /// </value>
        public string BatchSeparator
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the connection details.
        /// </summary>
        /// <value>
        /// The connection details.
        /// </value>
        public string ConnectionDetails
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the row limit.
        /// </summary>
        /// <value>
        /// The row limit.
        /// </value>
        public int RowLimit
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the execution timeout.
        /// </summary>
        /// <value>
        /// The execution timeout.
        /// </value>
        public int ExecutionTimeout
        {
            get;
            private set;
        }

        public string Messages { get { return _executionStrings.ToString(); } }

        /// <summary>
        /// Adds the execution strings line.
        /// </summary>
        /// <param name="text">The text.</param>
        private void AddExecutionStringsLine(string text)
        {
            // The cap is checked before each append, not after it. So the log stops growing once
            // it reaches 10,485,760 characters, but the last line added may take it past that. Any
            // lines after that point are dropped without notice.
            const int messagesSizeLimit = 10485760; // 10 megabytes
            if (_executionStrings.Length < messagesSizeLimit)
            {
                _executionStrings.AppendLine(text);
            }
        }

        /// <summary>
        /// Statements the completed handler.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.Data.StatementCompletedEventArgs"/> instance containing the event data.</param>
        internal void StatementCompletedHandler(object sender, StatementCompletedEventArgs e)
        {
            // The same StatementCompletedEventArgs instance can arrive twice in a row. The
            // reference check stops one statement from logging "rows affected" twice. A new
            // instance with the same count is still logged.
            if (!ReferenceEquals(e, this._eLast))
            {
                AddExecutionStringsLine(string.Format(CultureInfo.CurrentCulture, Strings.SqlFileExecutionContextInfo_RowsAffected, e.RecordCount));
                AddExecutionStringsLine(string.Empty);
                _eLast = e;
            }
        }

        /// <summary>
        /// Adds the start of batch.
        /// </summary>
        /// <param name="batch">The batch.</param>
        /// <param name="batchNumber">The batch number.</param>
        /// <param name="currentRepitition">The current repitition.</param>
        /// <param name="repetitionCount">The repetition count.</param>
        internal void AddStartOfBatch(ParsedBatch batch, int batchNumber, int currentRepitition, int repetitionCount)
        {
            if (this._useBatchBanners)
            {
                // The dashed line under the banner is built from the length of the formatted text,
                // so it always underlines the whole banner in any culture.
                var lineOne = string.Format(CultureInfo.CurrentCulture, Strings.SqlExecutionContextInfo_StartOfBatch, GetBatchName(batchNumber, currentRepitition, repetitionCount), batch.StartLineNumber);
                string lineTwo = new string('-', lineOne.Length);
                AddExecutionStringsLine(string.Empty);
                AddExecutionStringsLine(lineOne);
                AddExecutionStringsLine(lineTwo);
            }
        }

        /// <summary>
        /// Gets the name of the batch.
        /// </summary>
        /// <param name="batchNumber">The batch number.</param>
        /// <param name="currentRepitition">The current repitition.</param>
        /// <param name="repetitionCount">The repetition count.</param>
        /// <returns></returns>
        private static string GetBatchName(int batchNumber, int currentRepitition, int repetitionCount)
        {
            // When repetitionCount is 1 or less, the name is just the batch number, e.g. "3".
            // Otherwise currentRepitition is treated as zero-based and shown one-based, e.g. batch
            // 3, repetition index 1 of 4 gives "3 (2 / 4)".
            if (repetitionCount <= 1)
            {
                return batchNumber.ToString(CultureInfo.InvariantCulture);
            }
            else
            {
                return batchNumber.ToString(CultureInfo.InvariantCulture) + " (" + (currentRepitition + 1).ToString(CultureInfo.InvariantCulture) + " / " + repetitionCount.ToString(CultureInfo.InvariantCulture) + ")";
            }
        }

        /// <summary>
        /// Adds the end of batch.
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
                // The division is done in float, so whole milliseconds keep their fraction. For
                // example, 1234 ms becomes 1.234 and is printed with "N3" as "1.234" seconds,
                // using the current culture's separators.
                var elapsedSeconds = (float)(batchMilliseconds / 1000.0f);
                string lineOne = string.Format(CultureInfo.CurrentCulture, failed ? Strings.SqlExecutionContextInfo_EndOfBatchFailed : Strings.SqlExecutionContextInfo_EndOfBatch, GetBatchName(batchNumber, currentRepitition, repetitionCount), elapsedSeconds.ToString("N3", CultureInfo.CurrentCulture));
                string lineTwo = new string('-', lineOne.Length);
                AddExecutionStringsLine(string.Empty);
                AddExecutionStringsLine(lineOne);
                AddExecutionStringsLine(lineTwo);
            }
        }

        /// <summary>
        /// Infos the message handler.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.Data.SqlClient.SqlInfoMessageEventArgs"/> instance containing the event data.</param>
        internal void InfoMessageHandler(object sender, SqlInfoMessageEventArgs e)
        {
            // Each server message is added as its own line and counts toward the same size cap as
            // the banners.
            AddExecutionStringsLine(e.Message);
        }
    }
}
