/*
 * Finds which SQL Server release a connection targets, in two ways:
 * GetDatabaseCompatibilityVersion reads the compatibility level of the connection's initial
 * catalog from sys.databases, while GetSqlServerVersion reads the server's product major version
 * through SERVERPROPERTY. Both open their own SqlConnection, run one scalar query, map the number
 * onto SqlServerVersion and fall back to Unknown when the result is missing or of another type.
 * The overload taking separate settings only builds a connection string and hands it to the string
 * overload.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using BatchRunner;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.Sql
{
    /// <summary>
    /// Utility class to detect the server version of a provided connection.
    /// </summary>
    public static class SqlServerVersionDetector
    {
        #region Constants

        /// <summary>
        /// Contains the T-SQL query used to get the compatibility level of a database.
        /// </summary>
        private const string DatabaseCompatibilityLevelCommandText = @"SELECT d.[compatibility_level] FROM sys.databases d WHERE d.[name] = @databaseName";

        /// <summary>
        /// Contains the T-SQL query used to get the SQL Server version of the connected server.
        /// </summary>
        private const string SqlServerMajorVersionCommandText = @"SELECT convert(integer,LEFT(convert(varchar(128),SERVERPROPERTY('productversion')), charindex('.', convert(varchar(128),SERVERPROPERTY('productversion'))) - 1))";
        #endregion

        #region Static Methods

        /// <summary>
        /// Gets the current database's compatibility version.
        /// </summary>
        /// <param name="connectionString">The database connection information to query.</param>
        /// <returns>The detected version of the database.</returns>
        [SuppressMessage(
            "Microsoft.Security",
            "CA2100:Review SQL queries for security vulnerabilities",
            Justification = "Reviewed."
            )]
        [SuppressMessage(
             "Microsoft.Maintainability", 
            "CA1502:AvoidExcessiveComplexity", 
            Justification = "TODO: Look at reducing complexity"
        )]
        public static SqlServerVersion GetDatabaseCompatibilityVersion(string connectionString)
        {
            // An empty string is rejected here as well as null, both with ArgumentNullException.
            if (string.IsNullOrEmpty(connectionString))
            {
                throw new ArgumentNullException(nameof(connectionString));
            }

            var connection = new SqlConnectionStringBuilder(connectionString);
            // The query filters sys.databases by this catalog name, so without one there is
            // nothing to look up.
            if (string.IsNullOrWhiteSpace(connection.InitialCatalog))
            {
                throw new ArgumentException(GridResources.DatabaseNotSpecified, nameof(connectionString));
            }

            // Declared outside the try so the finally block can reach the connection even when
            // Open or the query throws.
            SqlConnection cnn = null;
            try
            {
                cnn = new SqlConnection(connection.ConnectionString);
                using (var cmd = new SqlCommand(DatabaseCompatibilityLevelCommandText, cnn))
                {
                    // The database name goes in as a parameter rather than being spliced into the
                    // query text.
                    cmd.Parameters.AddWithValue("@databaseName", connection.InitialCatalog);

                    if (cnn.State != ConnectionState.Open)
                    {
                        cnn.Open();
                    }

                    // ExecuteScalar gives null when no database matches the name, which falls
                    // through to Unknown.
                    var level = cmd.ExecuteScalar();
                    if (level != null && !DBNull.Value.Equals(level))
                    {
                        // Only these boxed numeric types are mapped; any other type, such as
                        // decimal, yields Unknown.
                        if (level is int || level is long || level is short || level is byte || level is double)
                        {
                            var version = Convert.ToInt64(level, CultureInfo.CurrentCulture);
                            // Each band covers ten levels; for example 110 lands in Sql2012,
                            // anything below 90 such as 80 is Sql2000, and 140 or higher, such as
                            // 150, is reported as Sql2017.
                            if (version < 90)
                            {
                                return SqlServerVersion.Sql2000;
                            }

                            if (version >= 90 && version < 100)
                            {
                                return SqlServerVersion.Sql2005;
                            }

                            if (version >= 100 && version < 110)
                            {
                                return SqlServerVersion.Sql2008;
                            }

                            if (version >= 110 && version < 120)
                            {
                                return SqlServerVersion.Sql2012;
                            }

                            if (version >= 120 && version < 130)
                            {
                                return SqlServerVersion.Sql2014;
                            }

                            if (version >= 130 && version < 140)
                            {
                                return SqlServerVersion.Sql2016;
                            }

                            if (version >= 140)
                            {
                                return SqlServerVersion.Sql2017;
                            }
                        }
                    }
                }
            }
            finally
            {
                if (cnn != null)
                {
                    if (cnn.State != ConnectionState.Closed)
                    {
                        cnn.Close();
                    }
                    else
                    {
                        cnn.Dispose();
                    }
                }
            }

            // Reached when the scalar was null, DBNull or not one of the accepted numeric types.
            return SqlServerVersion.Unknown;
        }

        /// <summary>
        /// Builds a connection string from the separate settings; user name and password are set
        /// only for SQL authentication, and TrustServerCertificate follows isTrustedConnection.
        /// </summary>
        public static SqlServerVersion GetSqlServerVersion(
            string serverName,
            bool isWindowsAuthentication,
            string userName,
            string password,
            bool isTrustedConnection,
            string database)
        {
            var builder = new SqlConnectionStringBuilder
                          {
                              DataSource = serverName,
                              IntegratedSecurity = isWindowsAuthentication,
                              TrustServerCertificate = isTrustedConnection,
                              InitialCatalog = database
                          };

            if (!isWindowsAuthentication)
            {
                builder.UserID = userName;
                builder.Password = password;
            }

            return GetSqlServerVersion(builder.ConnectionString);
        }

        /// <summary>
        /// Gets the current database version using a supplied connection string.
        /// </summary>
        /// <param name="connectionString">The connection string used to connect to the database.</param>
        /// <returns>A SqlServerVersion instance that indicates the version of the target server.</returns>
        public static SqlServerVersion GetSqlServerVersion(string connectionString)
        {
            SqlConnection cnn = null;
            try
            {
                cnn = new SqlConnection(connectionString);
                using (var cmd = new SqlCommand(SqlServerMajorVersionCommandText, cnn))
                {
                    if (cnn.State != ConnectionState.Open)
                    {
                        cnn.Open();
                    }

                    // The query cuts productversion at its first dot and converts that prefix to
                    // an integer, so a value such as 15.0.2000.5 comes back as 15.
                    object version = cmd.ExecuteScalar();
                    // A null or non-int result gives Unknown rather than an invalid cast.
                    if (!(version is int))
                    {
                        return SqlServerVersion.Unknown;
                    }

                    // The major version number is mapped onto the enum through the
                    // ToSqlServerVersion extension.
                    return ((int)version).ToSqlServerVersion();
                }
            }
            finally
            {
                if (cnn != null)
                {
                    if (cnn.State != ConnectionState.Closed)
                    {
                        cnn.Close();
                    }
                    else
                    {
                        cnn.Dispose();
                    }
                }
            }
        }

        #endregion
    }
}
