/*
 * Message pairing a connection string with one string that describes the missing objects. Both
 * values are stored unchecked and exposed through privately set properties.
 */
namespace GarbeNix.Common.Messages
{
    public class BIxPressDatabaseObjectsMissingMessage
    {
        public BIxPressDatabaseObjectsMissingMessage(string connectionString, string missingObjects)
        {
            this.ConnectionString = connectionString;
            this.MissingObjects = missingObjects;
        }

        public string ConnectionString { get; private set; }

        public string MissingObjects { get; private set; }
    }
}
