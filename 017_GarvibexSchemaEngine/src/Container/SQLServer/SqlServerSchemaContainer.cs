using System;
using System.Data.SqlClient;
using System.Text;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;

namespace Garvibex.SchemaEngine.Container.SQLServer
{
    /// <summary>
    /// A container read directly from a SQL Server database. Definitions that were left to be
    /// read on demand are fetched from the database it was read from.
    /// </summary>
    internal sealed class SqlServerSchemaContainer : DatabaseDirectSchemaContainer
    {
        internal SqlServerSchemaContainer(ContainerMode mode, DatabaseServerVersion serverVersion, string name, string collation,
            string serviceBrokerGuid, string serverName, string databaseName, string defaultSchemaName, string connectionString, bool isAzure)
            : base(mode, DatabaseServerType.SqlServer, serverVersion, name, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, connectionString, isAzure)
        {
        }

        public override void LoadObjectDefinition(IDefinableObject @object)
        {
            if (@object == null)
            {
                throw new ArgumentNullException("object");
            }

            // SQL Server 2000 keeps module text in syscomments rows; later versions return it
            // whole from OBJECT_DEFINITION.
            string sql = ServerVersion == DatabaseServerVersion.SqlServer2000
                ? "SELECT text FROM dbo.syscomments WHERE id = @objectId ORDER BY colid"
                : "SELECT OBJECT_DEFINITION(@objectId)";

            var definition = new StringBuilder();

            using (var connection = new SqlConnection(OriginalSource))
            {
                connection.Open();

                using (var command = new SqlCommand(sql, connection))
                {
                    command.Parameters.AddWithValue("@objectId", @object.ObjectMajorId);

                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                            {
                                definition.Append(reader.GetString(0));
                            }
                        }
                    }
                }
            }

            @object.Definition = definition.ToString();
        }
    }
}
