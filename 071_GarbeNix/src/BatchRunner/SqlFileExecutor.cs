/*
 * Gathers the text a SQL batch run produces, such as server info messages and row-count lines,
 * into one capped text buffer. The file path, connection details and batch separator are fixed at
 * construction and can only be read afterwards. The two handler methods have the signatures of
 * SqlConnection's InfoMessage event and SqlCommand's StatementCompleted event. Both feed
 * AddExecutionStringsLine, and ExecutionOutput returns everything appended so far.
 */
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Text;

namespace BatchRunner
{
    internal class SqlFileExecutor
    {
        //Maximum string size that can be added to execution output
        private const int MaxExecutionStringSize = 10485760;

        /// <summary>
        /// Holds the last StatementCompleted args that were logged, so the same args object
        /// delivered again is not logged twice.
        /// </summary>
        private StatementCompletedEventArgs _lastStatementCompletedArgs;
        private string _batchSeparator;
        private string _connectionDetails;
        private string _sqlFile;
        /// <summary>
        /// Grows with every appended line. Its length is what the size cap is checked against.
        /// </summary>
        private readonly StringBuilder _executionStrings = new StringBuilder(1024);

        public SqlFileExecutor(string sqlFile, string connectionDetails, string batchSeparator)
        {
            SqlFile = sqlFile;
            ConnectionDetails = connectionDetails;
            BatchSeparator = batchSeparator;
        }

        public string BatchSeparator
        {
            get { return _batchSeparator; }
            private set { _batchSeparator = value; }
        }

        public string ConnectionDetails
        {
            get { return _connectionDetails; }
            private set { _connectionDetails = value; }
        }

        public string ExecutionOutput
        {
            get { return _executionStrings.ToString(); }
        }

        public string SqlFile
        {
            get { return _sqlFile; }
            private set { _sqlFile = value; }
        }

        internal void InfoMessageHandler(object sender, SqlInfoMessageEventArgs e)
        {
            AddExecutionStringsLine(e.Message);
        }

        internal void StatementCompletedHandler(object sender, StatementCompletedEventArgs e)
        {
            // This is a reference comparison. A new args object with the same RecordCount is still
            // logged, and only a repeat of the very same object is skipped.
            if (e != _lastStatementCompletedArgs)
            //skip if this looks like a double fire of the event
            {
                AddExecutionStringsLine(string.Format(CultureInfo.CurrentCulture, GridResources.SqlFileExecutionContextInfo_RowsAffected, e.RecordCount));
                // The empty line separates each statement's row count from the output that follows
                // it.
                AddExecutionStringsLine(string.Empty);
                _lastStatementCompletedArgs = e;
            }
        }

        private void AddExecutionStringsLine(string text)
        {
            // The cap is checked before appending, so the line that crosses the limit is still
            // written whole and every line after it is dropped silently.
            if (_executionStrings.Length < MaxExecutionStringSize) _executionStrings.AppendLine(text);
        }
    }
}
