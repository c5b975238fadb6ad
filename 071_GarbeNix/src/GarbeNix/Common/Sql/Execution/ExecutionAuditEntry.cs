namespace GarbeNix.Common.Sql.Execution
{
    using System.Collections.Generic;
    using System.Text;
    using DataGrid;

    /// <summary>
    /// An entry that represents a single SQL statement execution audit.
    /// </summary>
    public class ExecutionAuditEntry
    {
        /// <summary>
        /// Backing field for <see cref="AuditProperties"/>.
        /// </summary>
        private readonly ExecutionAuditProperties _auditProperties;

        /// <summary>
        /// Backing field for <see cref="ConnectionString"/>.
        /// </summary>
        private string _connectionString;

        /// <summary>
        /// Backing field for <see cref="ErrorsString"/>.
        /// </summary>
        private string _errorsString;

        /// <summary>
        /// Backing field for <see cref="MessagesString"/>.
        /// </summary>
        private string _messagesString;

        /// <summary>
        /// Backing field for <see cref="ResultGrids"/>.
        /// </summary>
        private DataGridsCollection _resultGrids;

        /// <summary>
        /// Backing field for <see cref="SqlExecuted"/>.
        /// </summary>
        private string _sqlExecuted;

        /// <summary>
        /// Initializes a new instance of the <see cref="ExecutionAuditEntry" /> class.
        /// </summary>
        /// <param name="auditProperties">The audit properties.</param>
        /// <param name="connectionString">The connection string.</param>
        /// <param name="sqlExecuted">The SQL executed.</param>
        /// <param name="messages">The messages.</param>
        /// <param name="errors">The errors.</param>
        /// <param name="resultGrids">The result grids.</param>
        public ExecutionAuditEntry(ExecutionAuditProperties auditProperties, string connectionString, string sqlExecuted, string messages, string errors, DataGridsCollection resultGrids)
        {
            // Stored by reference, so later changes to the properties object show through
            // AuditProperties.
            _auditProperties = auditProperties;

            ConnectionString = connectionString;
            SqlExecuted = sqlExecuted;
            MessagesString = messages;
            ErrorsString = errors;
            // The string overload keeps errors exactly as given, null included, while the other
            // overload turns a null error list into an empty string.
            ResultGrids = resultGrids;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ExecutionAuditEntry" /> class.
        /// </summary>
        /// <param name="auditProperties">The audit properties.</param>
        /// <param name="connectionString">The connection string.</param>
        /// <param name="sqlExecuted">The SQL executed.</param>
        /// <param name="messages">The messages.</param>
        /// <param name="errors">The errors.</param>
        /// <param name="resultGrids">The result grids.</param>
        public ExecutionAuditEntry(ExecutionAuditProperties auditProperties, string connectionString, string sqlExecuted, string messages, IEnumerable<SqlExecutionError> errors, DataGridsCollection resultGrids)
        {
            _auditProperties = auditProperties;

            ConnectionString = connectionString;
            SqlExecuted = sqlExecuted;
            MessagesString = messages;
            // A null error list becomes an empty string so ErrorsString is not null when built
            // from this overload.
            if (errors != null)
            {
                StringBuilder sb = new StringBuilder();
                foreach (SqlExecutionError error in errors)
                {
                    // Each error is followed by a blank line; for two errors the result is error1,
                    // newline, newline, error2, newline, newline.
                    sb.AppendLine(error.ToString());
                    sb.AppendLine();
                }

                ErrorsString = sb.ToString();
            }
            else
            {
                ErrorsString = string.Empty;
            }

            ResultGrids = resultGrids;
        }

        /// <summary>
        /// Gets the audit properties used to write this audit.
        /// </summary>
        public ExecutionAuditProperties AuditProperties
        {
            get { return _auditProperties; }
        }

        /// <summary>
        /// Gets the connection string of the SQL connection that was being executed against.
        /// </summary>
        public string ConnectionString
        {
            get { return _connectionString; }
            private set { _connectionString = value; }
        }

        /// <summary>
        /// Gets a string containing the errors that the SQL connection encountered.
        /// </summary>
        public string ErrorsString
        {
            get { return _errorsString; }
            private set { _errorsString = value; }
        }

        /// <summary>
        /// Gets a string containing the messages returned from the SQL connection (usually 'row(s) affected by query').
        /// </summary>
        public string MessagesString
        {
            get { return _messagesString; }
            private set { _messagesString = value; }
        }

        /// <summary>
        /// Gets the grids of results returned by the SQL connection.
        /// </summary>
        public DataGridsCollection ResultGrids
        {
            get { return _resultGrids; }
            private set { _resultGrids = value; }
        }

        /// <summary>
        /// Gets the SQL that was executed against the SQL connection.
        /// </summary>
        public string SqlExecuted
        {
            get { return _sqlExecuted; }
            private set { _sqlExecuted = value; }
        }

        /// <summary>
        /// Clears the references to the entry execution contents.
        /// </summary>
        public void ClearReferences()
        {
            // Drops the large content so the entry can stay queued without holding result grids;
            // connection string and audit properties are kept. Text fields become empty rather
            // than null.
            ResultGrids = null;
            ErrorsString = string.Empty;
            MessagesString = string.Empty;
            SqlExecuted = string.Empty;
        }
    }
}
