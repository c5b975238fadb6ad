/*
 * Gathers the messages from running a SQL file into one buffer: row-count lines from
 * statement-completed events and server info messages, read back as text through Messages. Nothing
 * here clears the buffer.
 */
using System.Data;
using System.Text;
using System.Data.SqlClient;
using System.Globalization;

namespace GarbeNix.Common.Sql.Execution
{
    using Properties;

    internal class SqlFileExecutionContextInfo
    {
        private readonly StringBuilder _executionStrings = new StringBuilder(1024);

        public SqlFileExecutionContextInfo(string sqlFile, string connectionDetails, string batchSeparator)
        {
            SqlFile = sqlFile;
            ConnectionDetails = connectionDetails;
            BatchSeparator = batchSeparator;
        }

        public string SqlFile { get; private set; }

        public string BatchSeparator { get; private set; }

        public string ConnectionDetails { get; private set; }

        private void AddExecutionStringsLine(string text)
        {
            const int messagesSizeLimit = 10485760; // 10 megabytes
            // The length is checked before appending, so once the buffer holds 10485760 characters
            // later lines are dropped silently; the last line added may pass the limit.
            if (this._executionStrings.Length < messagesSizeLimit)
            {
                this._executionStrings.AppendLine(text);
            }
        }

        /// <summary>
        /// Remembers the last args, so one args instance raised twice logs its count once.
        /// </summary>
        private StatementCompletedEventArgs eLast;
        internal void StatementCompletedHandler(object sender, StatementCompletedEventArgs e)
        {
            if (!ReferenceEquals(e, this.eLast))
            {
                AddExecutionStringsLine(string.Format(CultureInfo.CurrentCulture, Strings.SqlFileExecutionContextInfo_RowsAffected, e.RecordCount));
                AddExecutionStringsLine(string.Empty);
                this.eLast = e;
            }
        }

        internal void InfoMessageHandler(object sender, SqlInfoMessageEventArgs e)
        {
            AddExecutionStringsLine(e.Message);
        }

        /// <summary>
        /// Copies the whole buffer into a new string on each read.
        /// </summary>
        public string Messages { get { return _executionStrings.ToString(); } }
    }
}
