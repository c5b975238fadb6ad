/*
 * Carries a server instance name, the SQL Server version found there and the version required. The
 * constructor only stores these values; it does not compare them.
 */
using GarbeNix.Common.Enums;

namespace GarbeNix.Common.Messages {
    public class SqlServerVersionNotValidMessage {
        public SqlServerVersionNotValidMessage(string serverInstance, SqlServerVersion encounteredSqlServerVersion, SqlServerVersion requiredSqlServerVersion) {
            EncounteredSqlServerVersion = encounteredSqlServerVersion;
            RequiredSqlServerVersion = requiredSqlServerVersion;
            ServerInstance = serverInstance;
        }

        public SqlServerVersion EncounteredSqlServerVersion { get; private set; }
        public SqlServerVersion RequiredSqlServerVersion { get; private set; }
        public string ServerInstance { get; private set; }
    }
}
