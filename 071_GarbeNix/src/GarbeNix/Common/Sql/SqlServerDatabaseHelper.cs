using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using BatchRunner;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Wrappers;
using GarbeNix.Common.Sql.Helper;

namespace GarbeNix.Common.Sql
{
    public static class SqlServerDatabaseHelper
    {
        #region Functions

        /// <summary>
        /// Loads the databases.
        /// </summary>
        /// <param name="serverName">Name of the server.</param>
        /// <param name="isWindowsAuthentication">if set to <c>true</c> [is windows authentication].</param>
        /// <param name="userName">Name of the user.</param>
        /// <param name="password">The password.</param>
        /// <returns>IEnumerable{System.String}.</returns>
        /// <exception cref="System.ArgumentException">Invalid Argument.</exception>
        public static IEnumerable<string> LoadDatabases(string serverName, bool isWindowsAuthentication, string userName, string password)
        {
            // A timeout of zero keeps the connection builder's default connect timeout.
            return LoadDatabases(serverName, isWindowsAuthentication, userName, password, 0);
        }

        /// <summary>
        /// Loads databases.
        /// </summary>
        /// <param name="serverName">Server Name.</param>
        /// <param name="isWindowsAuthentication">Indicates whether we should use Windows authentication to connect.</param>
        /// <param name="userName">User name.</param>
        /// <param name="password">Password.</param>
        /// <param name="timeoutInSeconds">Timeout in seconds or 0 for the default.</param>
        /// <returns>The database names on the specified SQL Server Instance.</returns>
        public static IEnumerable<string> LoadDatabases(string serverName, bool isWindowsAuthentication, string userName, string password, int timeoutInSeconds)
        {
            // A blank server name is rejected before any connection string is built.
            if (string.IsNullOrWhiteSpace(serverName))
            {
                throw new ArgumentException(GridResources.ParameterValueInvalid, nameof(serverName));
            }

            if (!isWindowsAuthentication)
            {
                // The user name is required only for SQL authentication; an empty password is
                // still accepted.
                if (string.IsNullOrWhiteSpace(userName))
                {
                    throw new ArgumentException(GridResources.ParameterValueInvalid, nameof(userName));
                }
            }
            var conBuilder = new SqlConnectionStringBuilder
                           {
                               IntegratedSecurity = isWindowsAuthentication,
                               DataSource = serverName
                           };
            // Credentials are set only for SQL authentication, so Windows logins never carry a
            // user name or password in the connection string.
            if (!isWindowsAuthentication)
            {
                conBuilder.UserID = userName;
                conBuilder.Password = password;
            }

            // Zero and negative timeouts are ignored rather than passed on, which keeps the
            // default.
            if (timeoutInSeconds > 0)
            {
                conBuilder.ConnectTimeout = timeoutInSeconds;
            }
            return ServerHelper.GetDatabaseNames(conBuilder.ConnectionString);
        }

        /// <summary>
        /// Populates the ssis package list.
        /// </summary>
        /// <param name="serverName">Name of the server.</param>
        /// <param name="isWindowsAuthentication">if set to <c>true</c> [is windows authentication].</param>
        /// <param name="userName">Name of the user.</param>
        /// <param name="password">The password.</param>
        /// <param name="isTrustedConnection">if set to <c>true</c> [is trusted connection].</param>
        /// <param name="database">The database.</param>
        /// <param name="path">The path.</param>
        /// <param name="isSsisServer">if set to <c>true</c> [is SSIS server].</param>
        /// <param name="sqlServerVersion">The SQL Server version, used when the server is an SSIS server.</param>
        /// <returns>IEnumerable{FileSystemObject}.</returns>
        public static IEnumerable<FileSystemObject> PopulateSsisPackageList(string serverName, bool isWindowsAuthentication,
                                                                            string userName, string password,
                                                                            bool isTrustedConnection, string database,
                                                                            string path, bool isSsisServer,
                                                                            SqlServerVersion sqlServerVersion)
        {
            // For SSIS servers the version the caller passes is trusted, while for SQL Server
            // storage it is queried, which needs a live connection.
            if (!isSsisServer)
            {
                sqlServerVersion = SqlServerVersionDetector.GetSqlServerVersion(
                    serverName,
                    isWindowsAuthentication,
                    userName,
                    password,
                    isTrustedConnection,
                    database
                );
            }
            var svc = SsisPackageManagerFrameworkAndToolsLocator.InitializeSsisPackageManagerFrameworkAndTools(sqlServerVersion);
            // When no package tooling exists for the detected version, the result is an empty list
            // rather than an error.
            if (svc == null)
            {
                return Enumerable.Empty<FileSystemObject>();
            }

            var location = isSsisServer ? PackageLocation.SsisServer : PackageLocation.SqlServer;
            var connectionString = new SqlConnectionStringBuilder
                                   {
                                       DataSource = serverName,
                                       InitialCatalog = database,
                                       IntegratedSecurity = isWindowsAuthentication,
                                       TrustServerCertificate = isTrustedConnection
                                   };
            if (!isWindowsAuthentication)
            {
                connectionString.UserID = userName;
                connectionString.Password = password;
            }
            string connString = connectionString.ConnectionString;
            var children = new List<FileSystemObject>();
            // ToList fully reads the store listing before any child objects are built.
            svc.SsisToolsBase.PopulateImmediateChildrenInSsisStore(serverName, path, (int)location, isWindowsAuthentication, userName, password).ToList()
                .ForEach(
                         x =>
                         {
                             // Only an item type of exactly "Folder", case-sensitive, becomes a
                             // directory; anything else, blank included, is a file.
                             var type = string.IsNullOrWhiteSpace(x.ItemType) || x.ItemType != "Folder"
                                        ? FileSystemObjectType.File
                                        : FileSystemObjectType.Directory;
                             var childItem = new FileSystemObject(x.Value.ToString(), x.Text, x.Size,
                                                                  type, x.DateCreated, x.DateModified, type == FileSystemObjectType.Directory,
                                                                  null, isSsisServer ? PackageLocation.SsisServer : PackageLocation.SqlServer)
                                                 {
                                                     ConnectionString = connString,
                                                     SqlServerVersion = sqlServerVersion,
                                                     IsSqlServerVersionKnown = sqlServerVersion >= SqlServerVersion.Sql2000
                                                 };
                             children.Add(childItem);
                         }
                );
            // Every child shares the same connection string, which includes the credentials when
            // SQL authentication is used.
            return children.AsEnumerable();
        }

        #endregion
    }
}
