/*
 * Message reporting a database whose SqlServerVersion is not the required one. It carries the
 * database name, the version found and the version required. No comparison happens here; the
 * values are only stored.
 */
namespace GarbeNix.Common.Messages
{
    using Enums;

    public class DatabaseCompatibilityVersionNotValidMessage
    {
        public DatabaseCompatibilityVersionNotValidMessage(
            string databaseName,
            SqlServerVersion encounteredSqlServerVersion,
            SqlServerVersion requiredSqlServerVersion)
        {
            this.DatabaseName = databaseName;
            this.EncounteredSqlServerVersion = encounteredSqlServerVersion;
            this.RequiredSqlServerVersion = requiredSqlServerVersion;
        }

        public string DatabaseName { get; private set; }

        public SqlServerVersion EncounteredSqlServerVersion { get; private set; }

        public SqlServerVersion RequiredSqlServerVersion { get; private set; }
    }
}
