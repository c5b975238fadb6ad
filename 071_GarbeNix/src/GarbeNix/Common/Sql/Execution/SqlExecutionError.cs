/*
 * Turns a SQL error into one message prefixed with a script line number, either from a plain text
 * and line or from a SqlError and the batch it came from. The SqlError path formats the procedure,
 * number, level, state and message, and maps the error's batch-relative line to a line in the
 * whole script. Both constructors end in Construct, which sets LineNumber and builds Message in a
 * "Line n: text" form.
 */
using System;
using System.ComponentModel;
using System.Data.SqlClient;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Text;
using GarbeNix.Common.Sql.Batching;

namespace GarbeNix.Common.Sql.Execution
{
    /// <summary>
    /// Represents an <see cref="SqlError">SQLError</see> and thelinenumber of the batch with the error
    /// </summary>
    [Localizable(false)]
    public class SqlExecutionError
    {
        private string _message;

        public SqlExecutionError(string message, int lineNumber)
        {
            Construct(message, lineNumber);
        }

        /// <summary>
        /// Both arguments are required. A null error or batch throws ArgumentNullException before
        /// anything is built.
        /// </summary>
        public SqlExecutionError(SqlError error, ParsedBatch batch)
        {
            if (error == null) throw new ArgumentNullException("error");
            if (batch == null) throw new ArgumentNullException("batch");

            var messageBuilder = new StringBuilder(64);

            // The procedure prefix is added only when the error came from inside a stored
            // procedure or another named object.
            if (!string.IsNullOrEmpty(error.Procedure))
            {
                messageBuilder.Append("Procedure: ");
                messageBuilder.Append(error.Procedure);
                messageBuilder.Append(", ");
            }

            messageBuilder.Append("Msg ");
            messageBuilder.Append(error.Number.ToString(CultureInfo.InvariantCulture));
            messageBuilder.Append(", Level ");
            messageBuilder.Append(error.Class.ToString(CultureInfo.InvariantCulture));
            messageBuilder.Append(", State ");
            messageBuilder.Append(error.State.ToString(CultureInfo.InvariantCulture));
            messageBuilder.Append(":\r\n\r\n");
            messageBuilder.Append(error.Message);

            // A reported line beyond the batch's own line count cannot be mapped into the batch,
            // so the error is pinned to the batch's first line instead.
            if (error.LineNumber > batch.LineCount)
            {
                Construct(messageBuilder.ToString(), batch.StartLineNumber);
            }
            else
            {
                Construct(messageBuilder.ToString(), error.LineNumber + (batch.StartLineNumber - 1));
            }
        }

        public int LineNumber { get; private set; }

        public string Message
        {
            get { return _message; }
            private set { _message = value; }
        }

        public override string ToString()
        {
            return Message;
        }

        #region Methods (1)

        // Private Methods (1) 

        [SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "Round tripping not needed")]
        private void Construct(string message, int lineNumber)
        {
            LineNumber = lineNumber;

            if (message.StartsWith("line", StringComparison.OrdinalIgnoreCase) && message.IndexOf(":", StringComparison.Ordinal) > 0)
            {
                // An empty char array passed to TrimStart trims leading white space, which drops
                // the space after the old colon.
                Message = string.Format(CultureInfo.CurrentCulture, "Line {0}: {1}", LineNumber.ToString(CultureInfo.CurrentCulture), message.Substring(message.IndexOf(":", StringComparison.Ordinal) + 1).TrimStart(new char[0]));
            }
            else
            {
                Message = string.Format(CultureInfo.CurrentCulture, "Line {0}: {1}", LineNumber.ToString(CultureInfo.CurrentCulture), message);
            }
        }

        #endregion Methods
    }
}
