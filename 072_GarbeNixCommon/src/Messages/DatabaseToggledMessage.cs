/*
 * Sealed message carrying a connection string and a flag telling whether the database is enabled.
 * The constructor takes the flag first and the connection string second.
 */
namespace GarbeNix.Common.Messages
{
    /// <summary>
    /// DatabaseToggledMessage
    /// </summary>
    public sealed class DatabaseToggledMessage
    {
        public DatabaseToggledMessage(bool isDatabaseEnabled, string connectionString)
        {
            this.ConnectionString = connectionString;
            this.IsDatabaseEnabled = isDatabaseEnabled;
        }

        public string ConnectionString { get; private set; }

        public bool IsDatabaseEnabled { get; private set; }
    }
}
