/*
 * Asks for a SQL Server to be selected, optionally with a current connection string; the
 * one-argument constructor passes null for it.
 */
namespace GarbeNix.Common.Messages {
    public class SelectSqlServerRequestedMessage {
        public SelectSqlServerRequestedMessage(object sender) : this(sender, null) {
        }

        public SelectSqlServerRequestedMessage(object sender, string existingConnectionString) {
            Sender = sender;
            ExistingConnectionString = existingConnectionString;
        }

        /// <summary>
        /// Unlike Sender, this string can be replaced after construction.
        /// </summary>
        public string ExistingConnectionString { get; set; }
        public object Sender { get; private set; }
    }
}
