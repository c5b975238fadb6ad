using System;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Events;

namespace GarbeNix.Common.Sql.Execution
{
    /// <summary>
    /// Can be implemented directly, but it is recommended to use <see cref="DatabaseContainerDeployer"/>
    /// to guarantee consistent operations.
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Deployer", Justification = "Deployer")]
    public interface IDatabaseContainerDeployer
    {
        /// <summary>
        /// Event fired for monitoring deployment progress.
        /// </summary>
        event EventHandler<ProgressEventArgs> ProgressUpdated;

        /// <summary>
        /// Deploys the database container (schema and such) to the given database with the specified name.
        /// </summary>
        /// <param name="serverConnectionString">Valid connection string to a SQL Server, cannot use integrated security due to elevated permissions requirements.</param>
        /// <param name="databaseName">Name of the initial database on the server, if not already created.</param>
        /// <param name="container">The object container to use to create the database.</param>
        void CreateDatabase(string serverConnectionString, string databaseName, DatabaseContainer container);

        /// <summary>
        /// Return a value indicating whether or not the database container (schema and such) is up-to-date, and what version the database container has installed.
        /// </summary>
        /// <param name="connectionString">Valid connection string to a SQL Server, can use integrated security, and will not elevate privileges.</param>
        /// <param name="container">The object container to use in checking the database against.</param>
        /// <param name="currentVersion">The int value to fill with the database current version if the check succeeds.</param>
        /// <returns>true if the database as described by the container is up to date, false otherwise.</returns>
        bool IsDatabaseUpToDate(string connectionString, DatabaseContainer container, out int currentVersion);

        /// <summary>
        /// Updates the database container (schema and such) to the version installed with the current program.
        /// </summary>
        /// <param name="connectionString">Valid connection string to a SQL Server, cannot use integrated security due to elevated permissions requirements.</param>
        /// <param name="container">The object container to use in updating the database.</param>
        void UpdateDatabase(string connectionString, DatabaseContainer container);
    }
}
