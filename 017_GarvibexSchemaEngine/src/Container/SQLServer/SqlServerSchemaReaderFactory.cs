using System;
using System.Data.SqlClient;
using System.Globalization;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Properties;

namespace Garvibex.SchemaEngine.Container.SQLServer
{
    /// <summary>
    /// Connects to the source database, finds its version, edition, collation and names, and
    /// creates the reader for that version.
    /// </summary>
    internal static class SqlServerSchemaReaderFactory
    {
        private const int AzureEngineEdition = 5;

        public static SchemaReader GetSpecificSqlServerSchemaReader(string source, ContainerMode mode)
        {
            int majorVersion;
            int engineEdition;
            int compatibilityLevel;
            string collation;
            string serviceBrokerGuid;
            string serverName;
            string databaseName;
            string defaultSchemaName;

            using (var connection = new SqlConnection(source))
            {
                connection.Open();

                using (var command = new SqlCommand(
                    "SELECT CONVERT(varchar(128), SERVERPROPERTY('ProductVersion')), CONVERT(int, SERVERPROPERTY('EngineEdition')), " +
                    "CONVERT(sysname, DATABASEPROPERTYEX(DB_NAME(), 'Collation')), CONVERT(sysname, SERVERPROPERTY('ServerName')), DB_NAME()", connection))
                using (var reader = command.ExecuteReader())
                {
                    if (!reader.Read())
                    {
                        throw new InvalidOperationException(Strings.SqlServerSchemaReaderFactory_UnknownError);
                    }

                    string productVersion = reader.GetString(0);
                    majorVersion = int.Parse(productVersion.Substring(0, productVersion.IndexOf('.')), CultureInfo.InvariantCulture);
                    engineEdition = reader.IsDBNull(1) ? 0 : reader.GetInt32(1);
                    collation = reader.IsDBNull(2) ? string.Empty : reader.GetString(2);
                    serverName = reader.IsDBNull(3) ? connection.DataSource : reader.GetString(3);
                    databaseName = reader.IsDBNull(4) ? connection.Database : reader.GetString(4);
                }

                if (majorVersion <= (int)DatabaseServerVersion.SqlServer2000)
                {
                    serviceBrokerGuid = string.Empty;
                    compatibilityLevel = 80;
                    using (var command = new SqlCommand("SELECT USER_NAME()", connection))
                    {
                        defaultSchemaName = Convert.ToString(command.ExecuteScalar(), CultureInfo.InvariantCulture);
                    }
                }
                else
                {
                    using (var command = new SqlCommand(
                        "SELECT CONVERT(varchar(40), service_broker_guid), compatibility_level, SCHEMA_NAME() FROM sys.databases WHERE database_id = DB_ID()", connection))
                    using (var reader = command.ExecuteReader())
                    {
                        reader.Read();
                        serviceBrokerGuid = reader.IsDBNull(0) ? string.Empty : reader.GetString(0);
                        compatibilityLevel = reader.IsDBNull(1) ? 0 : Convert.ToInt32(reader.GetValue(1), CultureInfo.InvariantCulture);
                        defaultSchemaName = reader.IsDBNull(2) ? "dbo" : reader.GetString(2);
                    }
                }
            }

            if (engineEdition == AzureEngineEdition)
            {
                return compatibilityLevel >= 140
                    ? (SchemaReader)new Azure2017SchemaReader(source, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, mode)
                    : new Azure2016SchemaReader(source, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, mode);
            }

            switch ((DatabaseServerVersion)majorVersion)
            {
                case DatabaseServerVersion.SqlServer2000:
                    return new SqlServer2000SchemaReader(source, collation, serverName, databaseName, defaultSchemaName, mode);
                case DatabaseServerVersion.SqlServer2005:
                    return new SqlServer2005SchemaReader(source, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, mode);
                case DatabaseServerVersion.SqlServer2008:
                    return new SqlServer2008SchemaReader(source, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, mode);
                case DatabaseServerVersion.SqlServer2012:
                    return new SqlServer2012SchemaReader(source, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, mode);
                case DatabaseServerVersion.SqlServer2014:
                    return new SqlServer2014SchemaReader(source, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, mode);
                case DatabaseServerVersion.SqlServer2016:
                    return new SqlServer2016SchemaReader(source, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, mode);
                default:
                    if (majorVersion > (int)DatabaseServerVersion.SqlServer2017)
                    {
                        // Later versions read with the newest script this engine has.
                        goto case DatabaseServerVersion.SqlServer2017;
                    }
                    throw new NotSupportedException(Strings.SqlServerSchemaReaderFactory_Unknown_server_version__only_SQL_Server_2000__2005__2008__2012_and_2014_are_supported_);
                case DatabaseServerVersion.SqlServer2017:
                    return new SqlServer2017SchemaReader(source, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, mode);
            }
        }
    }
}
