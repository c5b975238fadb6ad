/*
 * Sealed message carrying the connection string of the database to validate. The value is stored
 * as given, with no null or format check.
 */
namespace GarbeNix.Common.Messages
{
    /// <summary>
    /// DatabaseValidationRequestedMessage
    /// </summary>
    public sealed class DatabaseValidationRequestedMessage
    {
        public DatabaseValidationRequestedMessage(string connectionString)
        {
            this.ConnectionString = connectionString;
        }

        public string ConnectionString { get; private set; }
    }
}
