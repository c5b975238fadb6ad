namespace Garvibex.SchemaEngine.Container
{
    using Garvibex.SchemaEngine.Enumerations;


    // This abstract class is base for Container that connect to a database and read information directly from a database
    // The common base functionality is here.
    public abstract class DatabaseDirectSchemaContainer : SchemaContainer
    {
        // ------------------------------------------------
        // Constructor is internal because Derived Class can be public.
        // ------------------------------------------------
        internal DatabaseDirectSchemaContainer
        (
            ContainerMode mode,
            DatabaseServerType serverType,
            DatabaseServerVersion serverVersion,
            string name,
            string collation,
            string serviceBrokerGuid,
            string serverName,
            string databaseName,
            string defaultSchemaName,
            string connectionString,
            bool isAzure
        )
            : base(mode, serverType, serverVersion, name, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, connectionString, isAzure)
        {
        }


        /// <summary>
        /// Direct synchronization is enabled here because every derived container holds a live
        /// connection string, so changes can be applied straight to the database.
        /// </summary>
        public override bool SupportsDirectSynchronization { get { return true; } }
        /// <summary>
        /// The server version comes from the connected database itself, so the container always
        /// reports a specific version.
        /// </summary>
        public override bool HasSpecificVersion            { get { return true; } }
    }
}
