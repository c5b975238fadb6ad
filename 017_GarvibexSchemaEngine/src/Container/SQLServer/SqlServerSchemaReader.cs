using System;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Events;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Sql.Events;

namespace Garvibex.SchemaEngine.Container.SQLServer
{
    /// <summary>
    /// Base class of the version-specific SQL Server readers. It runs the version's read script
    /// against the database and hands each result set, in order, to the delegate that the
    /// version lists for the container mode.
    /// </summary>
    internal abstract class SqlServerSchemaReader : SchemaReader
    {
        private readonly string _collation;
        private readonly string _serviceBrokerGuid;
        private readonly string _serverName;
        private readonly string _databaseName;
        private readonly string _defaultSchemaName;

        protected SqlServerSchemaReader(string source, string collation, string serviceBrokerGuid, string serverName, string databaseName, string defaultSchemaName, ContainerMode mode)
            : base(source, mode)
        {
            _collation = collation;
            _serviceBrokerGuid = serviceBrokerGuid;
            _serverName = serverName;
            _databaseName = databaseName;
            _defaultSchemaName = defaultSchemaName;
        }

        /// <summary>
        /// The read script of this server version for the mode.
        /// </summary>
        protected abstract string ReadSql(ContainerMode mode);

        protected abstract DatabaseServerVersion ServerVersion { get; }

        protected abstract bool IsAzure { get; }

        internal abstract SchemaReadObjectType[] ComparisonReadDelegateList { get; }

        internal abstract SchemaReadObjectType[] NavigationReadDelegateList { get; }

        internal abstract SchemaReadObjectType[] StorageObjectNavigationReadDelegateList { get; }

        /// <summary>
        /// Work that needs every result set read (such as attaching module text).
        /// </summary>
        protected abstract void PostProcess(SchemaContainer container);

        protected override ContainerType Type
        {
            get { return ContainerType.DatabaseDirect; }
        }

        private SchemaReadObjectType[] ReadDelegateList(ContainerMode mode)
        {
            switch (mode)
            {
                case ContainerMode.Navigation:
                    return NavigationReadDelegateList;
                case ContainerMode.StorageObjectNavigation:
                    return StorageObjectNavigationReadDelegateList;
                default:
                    return ComparisonReadDelegateList;
            }
        }

        internal override SchemaContainer ReadObjectsTypeSpecific()
        {
            var container = new SqlServerSchemaContainer(Mode, ServerVersion,
                string.Format(CultureInfo.InvariantCulture, "{0}.{1}", _serverName, _databaseName),
                _collation, _serviceBrokerGuid, _serverName, _databaseName, _defaultSchemaName, Source, IsAzure);

            string sql = ReadSql(Mode);
            SchemaReadObjectType[] readList = ReadDelegateList(Mode);

            OnConnectingToDataSource(new DatabaseConnectingEvent(Source));

            using (var connection = new SqlConnection(Source))
            {
                connection.Open();

                using (var command = new SqlCommand(sql, connection) { CommandTimeout = 0 })
                using (IDataReader reader = command.ExecuteReader())
                {
                    // Result sets come back in the order of the script; each is read by the
                    // delegate at the same position.
                    int index = 0;
                    do
                    {
                        if (index >= readList.Length)
                        {
                            break;
                        }

                        SchemaReadObjectType item = readList[index];
                        OnSchemaItemTypeReading(new SchemaReadProgressEvent(index, readList.Length, item.ObjectSubClass.ToString()));
                        item.ReadDelegate(reader, container);
                        index++;
                    }
                    while (reader.NextResult());
                }
            }

            PostProcess(container);

            return container;
        }

        protected override void DependencyScan(SchemaContainer container, ComparisonOptions options)
        {
            OnPostProcessing(new PostProcessingEvent(Strings.SqlServerSchemaReader_Dependency_scanning));
            new DependencyScanner().ScanDependencies(container, options);
        }
    }
}
