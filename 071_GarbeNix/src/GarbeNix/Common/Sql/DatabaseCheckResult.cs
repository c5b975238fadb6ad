/*
 * Holds the outcome of a database check: whether the server and database could be reached, and how
 * their version, compatibility level and database version compare with what is expected. The
 * constructor and setters are private, so a value can only come from one of the static factory
 * methods. Each factory sets DatabaseCheckResultType and fills only the fields that case needs.
 * Fields a case does not use stay at 0 for the versions and string.Empty for ObjectsNotFound, so
 * callers should check DatabaseCheckResultType before reading the others.
 */
namespace GarbeNix.Common.Sql
{
    using GarbeNix.Common.Enums;

    public class DatabaseCheckResult
    {
        private DatabaseCheckResult(DatabaseCheckResultType type, SqlServerVersion serverVersion,
            SqlServerVersion compatibilityLevel, string objectsNotFound, int foundDatabaseVersion, int expectedDatabaseVersion)
        {
            CompatibilityLevel = compatibilityLevel;
            ServerVersion = serverVersion;
            DatabaseCheckResultType = type;
            ExpectedDatabaseVersion = expectedDatabaseVersion;
            FoundDatabaseVersion = foundDatabaseVersion;
            ObjectsNotFound = objectsNotFound;
        }

        public SqlServerVersion CompatibilityLevel { get; private set; }
        public DatabaseCheckResultType DatabaseCheckResultType { get; private set; }
        public int ExpectedDatabaseVersion { get; private set; }
        public int FoundDatabaseVersion { get; private set; }
        /// <summary>
        /// ObjectsNotFound carries text only for MissingObjects. Every other factory sets it to
        /// string.Empty, never null.
        /// </summary>
        public string ObjectsNotFound { get; private set; }
        public SqlServerVersion ServerVersion { get; private set; }

        /// <summary>
        /// Connection failures carry no version data. The literal 0 is passed for both
        /// SqlServerVersion arguments, which C# converts implicitly to the enum.
        /// </summary>
        public static DatabaseCheckResult CouldNotConnectToDatabase()
        {
            return new DatabaseCheckResult(DatabaseCheckResultType.CouldNotConnectToDatabase, 0, 0, string.Empty, 0, 0);
        }

        public static DatabaseCheckResult CouldNotConnectToServer()
        {
            return new DatabaseCheckResult(DatabaseCheckResultType.CouldNotConnectToServer, 0, 0, string.Empty, 0, 0);
        }

        public static DatabaseCheckResult DatabaseCompatibilityLevelInvalid(SqlServerVersion serverVersion,
            SqlServerVersion compatibilityLevel)
        {
            return new DatabaseCheckResult(DatabaseCheckResultType.DatabaseCompatibilityLevelInvalid, serverVersion,
                compatibilityLevel, string.Empty, 0, 0);
        }

        /// <summary>
        /// The message argument becomes ObjectsNotFound, while both database version numbers stay
        /// 0.
        /// </summary>
        public static DatabaseCheckResult MissingObjects(SqlServerVersion serverVersion, SqlServerVersion compatibilityLevel,
            string message)
        {
            return new DatabaseCheckResult(DatabaseCheckResultType.MissingObjects, serverVersion, compatibilityLevel,
                message, 0, 0);
        }

        public static DatabaseCheckResult ServerVersionInvalid(SqlServerVersion serverVersion)
        {
            return new DatabaseCheckResult(DatabaseCheckResultType.ServerVersionInvalid, serverVersion, 0, string.Empty,
                0, 0);
        }

        /// <summary>
        /// FoundDatabaseVersion and ExpectedDatabaseVersion are both set to currentVersion, for
        /// example 7 and 7, so the two always compare equal for an up-to-date result.
        /// </summary>
        public static DatabaseCheckResult UpToDate(SqlServerVersion serverVersion, SqlServerVersion compatibilityLevel,
            int currentVersion)
        {
            return new DatabaseCheckResult(DatabaseCheckResultType.UpToDate, serverVersion, compatibilityLevel,
                string.Empty, currentVersion, currentVersion);
        }

        /// <summary>
        /// The found and expected versions are stored as given. For example, current 5 and expected
        /// 7 means the database is two versions behind.
        /// </summary>
        public static DatabaseCheckResult UpdateRequired(SqlServerVersion serverVersion, SqlServerVersion compatibilityLevel,
            int currentVersion, int expectedVersion)
        {
            return new DatabaseCheckResult(DatabaseCheckResultType.UpdateRequired, serverVersion, compatibilityLevel,
                string.Empty, currentVersion, expectedVersion);
        }
    }
}
