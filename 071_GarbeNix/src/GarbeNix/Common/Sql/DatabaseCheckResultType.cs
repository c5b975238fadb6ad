namespace GarbeNix.Common.Sql
{
    /// <summary>
    /// Defines the results for database up-to-date checks.
    /// </summary>
    public enum DatabaseCheckResultType
    {
        /// <summary>
        /// The database is entirely up to date.
        /// </summary>
        UpToDate,

        /// <summary>
        /// The server version is not valid for the program.
        /// </summary>
        ServerVersionInvalid,

        /// <summary>
        /// The database compatibility level is invalid for use with this application.
        /// </summary>
        DatabaseCompatibilityLevelInvalid,

        /// <summary>
        /// Database objects are missing from the database.
        /// </summary>
        MissingObjects,

        /// <summary>
        /// The database is not up to date, and there are pending updates.
        /// </summary>
        UpdateRequired,

        /// <summary>
        /// Could not connect to the target SQL Server.
        /// </summary>
        CouldNotConnectToServer,

        /// <summary>
        /// Could not connect to the target SQL Database.
        /// </summary>
        CouldNotConnectToDatabase
    }
}
