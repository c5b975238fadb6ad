/*
 * Message holding a connection string and two integer database versions, the current one and the
 * expected one. The constructor's expectedDbVersion argument becomes ExpectedDatabaseVersion, and
 * nothing here compares the two numbers.
 */
namespace GarbeNix.Common.Messages
{
    public class BIxPressDatabaseSchemaUpdateRequestedMessage
    {
        public BIxPressDatabaseSchemaUpdateRequestedMessage(string connectionString, int currentDatabaseVersion, int expectedDbVersion)
        {
            this.ConnectionString = connectionString;
            this.CurrentDatabaseVersion = currentDatabaseVersion;
            this.ExpectedDatabaseVersion = expectedDbVersion;
        }

        public string ConnectionString { get; private set; }

        public int CurrentDatabaseVersion { get; private set; }

        public int ExpectedDatabaseVersion { get; private set; }
    }
}
