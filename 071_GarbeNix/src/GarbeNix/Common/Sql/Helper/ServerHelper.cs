namespace GarbeNix.Common.Sql.Helper
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    ///  SQL Server related helpers.
    /// </summary>
    public static class ServerHelper
    {
        /// <summary>
        /// Gets the database names.
        /// </summary>
        /// <param name="connectionString">The connection string.</param>
        /// <returns>An enumerable of string consisting of all the database names</returns>
        [SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities", Justification="Reviewed.")]
        public static IEnumerable<string> GetDatabaseNames(string connectionString)
        {
            using (SqlConnection cn = new SqlConnection(connectionString))
            {
                cn.Open();

                // The default of 8 selects the older sysdatabases query when no version row comes
                // back.
                int serverVersionMajor = 8;

                bool isAzureDb = false;
                const string GetVersionSQL = "SELECT @@VERSION";
                using (SqlCommand cmdVersion = new SqlCommand(GetVersionSQL, cn))
                {
                    cmdVersion.CommandType = CommandType.Text;
                    cmdVersion.CommandTimeout = 0;
                    using (SqlDataReader reader = cmdVersion.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            string version = reader.GetString(0);
                            // The text of @@VERSION is checked for "azure". SERVERPROPERTY is not
                            // queried on that path, and the major version is taken as 10 so that
                            // sys.databases is used.
                            if (version.IndexOf("azure", StringComparison.OrdinalIgnoreCase) >= 0)
                            {
                                isAzureDb = true;
                            }
                        }
                    }
                }

                if (isAzureDb)
                {
                    serverVersionMajor = 10;
                }
                else
                {
                    const string GetMajorVersionSQL =
                            "DECLARE @ProductVersion varchar(128)\r\n" +
                            "SET @ProductVersion = convert(varchar(128),SERVERPROPERTY('productversion'))\r\n" +
                            "SELECT convert(integer,LEFT(@ProductVersion, charindex('.', @ProductVersion) - 1))";

                    using (SqlCommand cmdVersion = new SqlCommand(GetMajorVersionSQL, cn))
                    {
                        cmdVersion.CommandType = CommandType.Text;
                        cmdVersion.CommandTimeout = 0;
                        using (SqlDataReader reader = cmdVersion.ExecuteReader())
                        {
                            if (reader.Read())
                            {
                                serverVersionMajor = reader.GetInt32(0);
                            }
                        }
                    }
                }

                string sql = "SELECT name FROM master.dbo.sysdatabases ORDER BY name;";
                // Versions after 8 read sys.databases; version 8 and below use
                // master.dbo.sysdatabases.
                if (serverVersionMajor > 8)
                {
                    sql = "SELECT [name] from [master].[sys].[databases] ORDER BY [name];";
                }

                using (SqlCommand cmd = new SqlCommand(sql, cn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = 0;

                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            // This is an iterator, so the connection opens only when enumeration
                            // starts and stays open until enumeration finishes or the enumerator
                            // is disposed.
                            yield return rdr.GetString(0);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Converts just the instance name portion of a server name specification into a machine name.
        /// </summary>
        /// <param name="instanceName">
        /// A server name expression, frequently from a server manager lookup.
        /// The portion of the string to convert should resemble "(local)", "LOCALHOST", "[machine]",
        /// "[localhost]", "[127.0.0.1]", "[machine]\instance", and so forth.
        /// </param>
        /// <returns>A Universal Naming Convention (UNC) machine name.</returns>
        public static string GetMachineNameFromInstanceName(string instanceName)
        {
            if (instanceName == null)
            {
                throw new ArgumentNullException("instanceName");
            }

            // Get the server part of the name from the name\instance specification.
            int backslashIndex = instanceName.IndexOf("\\", StringComparison.Ordinal);
            // Only an index above 0 cuts the name. A leading backslash (index 0) leaves the whole
            // string untouched.
            if (backslashIndex > 0)
            {
                instanceName = instanceName.Substring(0, backslashIndex);
            }

            // Trim whitespace
            instanceName = instanceName.Trim();

            // Clean it up if self-referencing expression
            if (instanceName.StartsWith("localhost", StringComparison.OrdinalIgnoreCase) ||
                instanceName.StartsWith(".", StringComparison.OrdinalIgnoreCase) ||
                instanceName.StartsWith("(local)", StringComparison.OrdinalIgnoreCase) ||
                instanceName.StartsWith("(localhost)", StringComparison.OrdinalIgnoreCase) ||
                instanceName.StartsWith("127.0.0.1", StringComparison.OrdinalIgnoreCase))
            {
                instanceName = Environment.MachineName;
            }

            return instanceName;
        }
    }
}
