// Stands in for the SSIS catalog object model (assembly Microsoft.SqlServer.Management.IntegrationServices):
// IntegrationServices reads the SSISDB catalog of the SQL Server it is given (folders, projects, packages,
// environments, operations) with plain queries on the catalog views, and starts executions with the
// catalog's stored procedures. No SQL Server runs here, so opening the connection fails as it would.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;

namespace Microsoft.SqlServer.Management.IntegrationServices
{
    public abstract class CatalogObject
    {
        internal abstract DbConnection Db { get; }

        internal List<T> Query<T>(string sql, Func<IDataRecord, T> read, params (string Name, object Value)[] parameters)
        {
            var conn = Db;
            bool opened = conn.State != ConnectionState.Open;
            if (opened) conn.Open();
            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sql;
                    foreach (var (name, value) in parameters) AddParameter(cmd, name, value);
                    using (var reader = cmd.ExecuteReader())
                    {
                        var list = new List<T>();
                        while (reader.Read()) list.Add(read(reader));
                        return list;
                    }
                }
            }
            finally { if (opened) conn.Close(); }
        }

        internal static void AddParameter(DbCommand cmd, string name, object value)
        {
            var p = cmd.CreateParameter();
            p.ParameterName = name;
            p.Value = value ?? DBNull.Value;
            cmd.Parameters.Add(p);
        }

        internal static T Field<T>(IDataRecord r, string name)
        {
            int i = r.GetOrdinal(name);
            return r.IsDBNull(i) ? default(T) : (T)Convert.ChangeType(r.GetValue(i), Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T));
        }
    }

    /// <summary>A read-only collection of catalog objects, indexed by position or by name.</summary>
    public class CatalogCollection<T> : IEnumerable<T> where T : class
    {
        private readonly Func<List<T>> _load;
        private readonly Func<T, string> _name;
        private List<T> _items;

        internal CatalogCollection(Func<List<T>> load, Func<T, string> name) { _load = load; _name = name; }

        private List<T> Items => _items ?? (_items = _load());
        public int Count => Items.Count;
        public T this[int index] => Items[index];
        public T this[string name] => Items.FirstOrDefault(x => string.Equals(_name(x), name, StringComparison.OrdinalIgnoreCase));
        public bool Contains(string name) => this[name] != null;
        public void Refresh() => _items = null;
        public void Refresh(bool reload) => _items = null;
        public IEnumerator<T> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => Items.GetEnumerator();
    }

    public class IntegrationServices : CatalogObject
    {
        private readonly DbConnection _connection;

        public IntegrationServices() : this(new SqlConnection("Data Source=localhost;Integrated Security=SSPI")) { }

        public IntegrationServices(SqlConnection sqlConnection) : this((DbConnection)sqlConnection) { }

        private IntegrationServices(DbConnection connection)
        {
            _connection = connection;
            Connection = new CatalogServerConnection(connection);
            Catalogs = new CatalogCollection<Catalog>(
                () => Query("SELECT name FROM sys.databases WHERE name = @name", r => new Catalog(this, r.GetString(0)), ("@name", (object)"SSISDB")),
                c => c.Name);
        }

        /// <summary>An SMO Server: its ConnectionContext.SqlConnectionObject is used.</summary>
        public IntegrationServices(object server) : this(ServerConnection(server)) { }

        private static DbConnection ServerConnection(object server)
        {
            var context = server?.GetType().GetProperty("ConnectionContext")?.GetValue(server, null);
            return context?.GetType().GetProperty("SqlConnectionObject")?.GetValue(context, null) as DbConnection
                   ?? throw new ArgumentException("The server gives no SQL connection.", nameof(server));
        }

        internal override DbConnection Db => _connection;

        /// <summary>The server connection (its version is read once the connection has been opened).</summary>
        public CatalogServerConnection Connection { get; }
        public string Name => _connection.DataSource;
        public CatalogCollection<Catalog> Catalogs { get; }
    }

    public class Catalog : CatalogObject
    {
        internal Catalog(IntegrationServices parent, string name)
        {
            Parent = parent;
            Name = name;
            Folders = new CatalogCollection<CatalogFolder>(
                () => Query("SELECT folder_id, name, description FROM SSISDB.catalog.folders", r => new CatalogFolder(this, Field<long>(r, "folder_id"), Field<string>(r, "name"), Field<string>(r, "description"))),
                f => f.Name);
            Operations = new CatalogCollection<Operation>(
                () => Query("SELECT operation_id, operation_type, status, created_time, end_time, object_name, caller_name, stopped_by_name FROM SSISDB.catalog.operations", r => Operation.Read(this, r)),
                o => o.Id.ToString());
            Validations = new CatalogCollection<ValidationOperation>(
                () => Query("SELECT validation_id AS operation_id, 300 AS operation_type, status, created_time, end_time, object_name FROM SSISDB.catalog.validations", r => (ValidationOperation)Operation.Read(this, r, validation: true)),
                o => o.Id.ToString());
            Executions = new CatalogCollection<ExecutionOperation>(
                () => Query("SELECT execution_id AS operation_id, 200 AS operation_type, status, created_time, end_time, package_name AS object_name FROM SSISDB.catalog.executions", r => (ExecutionOperation)Operation.Read(this, r, true)),
                o => o.Id.ToString());
        }

        internal override DbConnection Db => Parent.Db;
        public IntegrationServices Parent { get; }
        public string Name { get; }
        public CatalogCollection<CatalogFolder> Folders { get; }
        public CatalogCollection<Operation> Operations { get; }
        public CatalogCollection<ExecutionOperation> Executions { get; }
        public CatalogCollection<ValidationOperation> Validations { get; }
        public string Urn => "IntegrationServices[@Name='" + Parent.Name + "']/Catalog[@Name='" + Name + "']";

        private string Property(string name) =>
            Query("SELECT property_value FROM SSISDB.catalog.catalog_properties WHERE property_name = @p", r => r.IsDBNull(0) ? null : r.GetValue(0).ToString(), ("@p", (object)name)).FirstOrDefault();

        public string EncryptionAlgorithm => Property("ENCRYPTION_ALGORITHM");
        public int MaxProjectVersions => int.TryParse(Property("MAX_PROJECT_VERSIONS"), out var v) ? v : 0;
        public bool OperationCleanupEnabled => Property("OPERATION_CLEANUP_ENABLED") == "TRUE";
        public int OperationLogRetentionTime => int.TryParse(Property("RETENTION_WINDOW"), out var v) ? v : 0;
        public bool VersionCleanupEnabled => Property("VERSION_CLEANUP_ENABLED") == "TRUE";
        public string SchemaVersion => Property("SCHEMA_VERSION");
        public string SchemaBuild => Property("SCHEMA_BUILD");
        public string ServerLoggingLevel => Property("SERVER_LOGGING_LEVEL");
        public long OperationLogNumberOfRecords => Query("SELECT COUNT_BIG(*) FROM SSISDB.catalog.operations", r => r.GetInt64(0)).FirstOrDefault();
        public long OperationLogSize => Query("SELECT COUNT_BIG(*) FROM SSISDB.catalog.operation_messages", r => r.GetInt64(0)).FirstOrDefault();
        public long VersionLogNumberOfRecords => Query("SELECT COUNT_BIG(*) FROM SSISDB.catalog.object_versions", r => r.GetInt64(0)).FirstOrDefault();
        public long VersionLogSize => VersionLogNumberOfRecords;
    }

    public class CatalogFolder : CatalogObject
    {
        internal CatalogFolder(Catalog parent, long id, string name, string description)
        {
            Parent = parent; FolderId = id; Name = name; Description = description;
            Projects = new CatalogCollection<ProjectInfo>(
                () => Query("SELECT project_id, name, description, last_deployed_time FROM SSISDB.catalog.projects WHERE folder_id = @f",
                    r => new ProjectInfo(this, Field<long>(r, "project_id"), Field<string>(r, "name"), Field<string>(r, "description"), Field<DateTimeOffset>(r, "last_deployed_time")),
                    ("@f", (object)id)),
                p => p.Name);
            Environments = new CatalogCollection<EnvironmentInfo>(
                () => Query("SELECT environment_id, name, description FROM SSISDB.catalog.environments WHERE folder_id = @f",
                    r => new EnvironmentInfo(this, Field<long>(r, "environment_id"), Field<string>(r, "name"), Field<string>(r, "description")),
                    ("@f", (object)id)),
                e => e.Name);
        }

        internal override DbConnection Db => Parent.Parent.Db;
        public Catalog Parent { get; }
        public long FolderId { get; }
        public string Name { get; }
        public string Description { get; }
        public CatalogCollection<ProjectInfo> Projects { get; }
        public CatalogCollection<EnvironmentInfo> Environments { get; }
    }

    public class ProjectInfo : CatalogObject
    {
        internal ProjectInfo(CatalogFolder parent, long id, string name, string description, DateTimeOffset deployed)
        {
            Parent = parent; ProjectId = id; Name = name; Description = description; LastDeployedTime = deployed;
            Packages = new CatalogCollection<PackageInfo>(
                () => Query("SELECT package_id, name, description FROM SSISDB.catalog.packages WHERE project_id = @p",
                    r => new PackageInfo(this, Field<long>(r, "package_id"), Field<string>(r, "name"), Field<string>(r, "description")),
                    ("@p", (object)id)),
                p => p.Name);
            Parameters = ParameterInfo.Load(this, 20, Name);
            References = new EnvironmentReferenceCollection(this);
        }

        internal override DbConnection Db => Parent.Db;
        public CatalogFolder Parent { get; }
        public long ProjectId { get; }
        public string Name { get; }
        public string Description { get; }
        public DateTimeOffset LastDeployedTime { get; }
        public CatalogCollection<PackageInfo> Packages { get; }
        public CatalogCollection<ParameterInfo> Parameters { get; }
        public EnvironmentReferenceCollection References { get; }

        /// <summary>The project deployment file (.ispac) as the catalog keeps it.</summary>
        public byte[] GetProjectBytes() =>
            Query("EXEC SSISDB.catalog.get_project @folder_name = @f, @project_name = @p", r => (byte[])r.GetValue(0),
                ("@f", (object)Parent.Name), ("@p", (object)Name)).FirstOrDefault();
    }

    public class ParameterInfo : CatalogObject
    {
        private readonly CatalogObject _owner;
        private ParameterInfo(CatalogObject owner) { _owner = owner; }
        internal override DbConnection Db => _owner.Db;
        public long Id { get; private set; }
        public string Name { get; private set; }
        public string DataType { get; private set; }
        public bool Required { get; private set; }
        public bool Sensitive { get; private set; }
        public string Description { get; private set; }
        public string ObjectName { get; private set; }

        internal static CatalogCollection<ParameterInfo> Load(CatalogObject owner, int objectType, string objectName) =>
            new CatalogCollection<ParameterInfo>(() => owner.Query(
                "SELECT p.parameter_id, p.parameter_name, p.data_type, p.required, p.sensitive, p.description, p.design_default_value, p.object_name FROM SSISDB.catalog.object_parameters p WHERE p.object_type = @t AND p.object_name = @n",
                r => new ParameterInfo(owner)
                {
                    Id = Field<long>(r, "parameter_id"), Name = Field<string>(r, "parameter_name"), DataType = Field<string>(r, "data_type"),
                    Required = Field<bool>(r, "required"), Sensitive = Field<bool>(r, "sensitive"), Description = Field<string>(r, "description"),
                    ObjectName = Field<string>(r, "object_name")
                },
                ("@t", (object)objectType), ("@n", (object)objectName)), p => p.Name);
    }

    public class PackageInfo : CatalogObject
    {
        internal PackageInfo(ProjectInfo parent, long id, string name, string description)
        {
            Parent = parent; PackageId = id; Name = name; Description = description;
            Parameters = ParameterInfo.Load(this, 30, name);
        }

        internal override DbConnection Db => Parent.Db;
        public ProjectInfo Parent { get; }
        public long PackageId { get; }
        public string Name { get; }
        public string Description { get; }
        public CatalogCollection<ParameterInfo> Parameters { get; }

        public class ExecutionValueParameterSet
        {
            public int ObjectType { get; set; }
            public string ParameterName { get; set; }
            public object ParameterValue { get; set; }
        }

        /// <summary>Creates an execution in the catalog, sets its parameter values and starts it; returns the execution ID.</summary>
        public long Execute(bool use32RuntimeOn64, EnvironmentReference reference, Collection<ExecutionValueParameterSet> setValueParameters)
        {
            var conn = Db;
            bool opened = conn.State != ConnectionState.Open;
            if (opened) conn.Open();
            try
            {
                long executionId;
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SSISDB.catalog.create_execution";
                    cmd.CommandType = CommandType.StoredProcedure;
                    AddParameter(cmd, "@folder_name", Parent.Parent.Name);
                    AddParameter(cmd, "@project_name", Parent.Name);
                    AddParameter(cmd, "@package_name", Name);
                    AddParameter(cmd, "@use32bitruntime", use32RuntimeOn64);
                    AddParameter(cmd, "@reference_id", reference?.ReferenceId);
                    var id = cmd.CreateParameter();
                    id.ParameterName = "@execution_id";
                    id.DbType = DbType.Int64;
                    id.Direction = ParameterDirection.Output;
                    cmd.Parameters.Add(id);
                    cmd.ExecuteNonQuery();
                    executionId = Convert.ToInt64(id.Value);
                }
                foreach (var p in setValueParameters ?? new Collection<ExecutionValueParameterSet>())
                    using (var cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = "SSISDB.catalog.set_execution_parameter_value";
                        cmd.CommandType = CommandType.StoredProcedure;
                        AddParameter(cmd, "@execution_id", executionId);
                        AddParameter(cmd, "@object_type", p.ObjectType);
                        AddParameter(cmd, "@parameter_name", p.ParameterName);
                        AddParameter(cmd, "@parameter_value", p.ParameterValue);
                        cmd.ExecuteNonQuery();
                    }
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SSISDB.catalog.start_execution";
                    cmd.CommandType = CommandType.StoredProcedure;
                    AddParameter(cmd, "@execution_id", executionId);
                    cmd.ExecuteNonQuery();
                }
                return executionId;
            }
            finally { if (opened) conn.Close(); }
        }
    }

    public class EnvironmentInfo : CatalogObject
    {
        internal EnvironmentInfo(CatalogFolder parent, long id, string name, string description)
        {
            Parent = parent; EnvironmentId = id; Name = name; Description = description;
            Variables = new CatalogCollection<EnvironmentVariable>(
                () => Query("SELECT variable_id, name, type, value, sensitive, description FROM SSISDB.catalog.environment_variables WHERE environment_id = @e",
                    r => new EnvironmentVariable
                    {
                        VariableId = Field<long>(r, "variable_id"), Name = Field<string>(r, "name"), Type = Field<string>(r, "type"),
                        Value = r.IsDBNull(r.GetOrdinal("value")) ? null : r.GetValue(r.GetOrdinal("value")),
                        Sensitive = Field<bool>(r, "sensitive"), Description = Field<string>(r, "description")
                    },
                    ("@e", (object)id)),
                v => v.Name);
        }

        internal override DbConnection Db => Parent.Db;
        public CatalogFolder Parent { get; }
        public long EnvironmentId { get; }
        public string Name { get; }
        public string Description { get; }
        public CatalogCollection<EnvironmentVariable> Variables { get; }
    }

    public class CatalogServerConnection
    {
        private readonly DbConnection _connection;
        internal CatalogServerConnection(DbConnection connection) { _connection = connection; }

        public string ServerInstance => _connection.DataSource;

        /// <summary>The server's version, or null while the connection has not been opened.</summary>
        public Version ServerVersion
        {
            get
            {
                try { return Version.TryParse(_connection.ServerVersion, out var v) ? v : null; }
                catch (InvalidOperationException) { return null; }
            }
        }
    }

    public class EnvironmentVariable
    {
        public long VariableId { get; set; }
        public string Name { get; set; }
        public string Type { get; set; }
        public object Value { get; set; }
        public bool Sensitive { get; set; }
        public string Description { get; set; }
    }

    public class EnvironmentReference
    {
        public long ReferenceId { get; set; }
        public string Name { get; set; }
        public string EnvironmentFolderName { get; set; }
        public char ReferenceType { get; set; }
    }

    public class EnvironmentReferenceCollection : IEnumerable<EnvironmentReference>
    {
        private readonly ProjectInfo _project;
        internal EnvironmentReferenceCollection(ProjectInfo project) { _project = project; }

        private List<EnvironmentReference> Items => _project.Query(
            "SELECT reference_id, environment_name, environment_folder_name, reference_type FROM SSISDB.catalog.environment_references WHERE project_id = @p",
            r => new EnvironmentReference
            {
                ReferenceId = CatalogObject.Field<long>(r, "reference_id"), Name = CatalogObject.Field<string>(r, "environment_name"),
                EnvironmentFolderName = CatalogObject.Field<string>(r, "environment_folder_name"), ReferenceType = CatalogObject.Field<string>(r, "reference_type")?.FirstOrDefault() ?? 'R'
            },
            ("@p", (object)_project.ProjectId));

        public int Count => Items.Count;

        /// <summary>The reference to the environment of that name in that folder (null folder: a relative reference).</summary>
        public EnvironmentReference this[string environmentName, string environmentSourceFolder] =>
            Items.FirstOrDefault(r => r.Name == environmentName && (environmentSourceFolder == null ? r.ReferenceType == 'R' : r.EnvironmentFolderName == environmentSourceFolder));

        public IEnumerator<EnvironmentReference> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => Items.GetEnumerator();
    }

    public class OperationMessage
    {
        public long Id { get; set; }
        public string Message { get; set; }
        public short? MessageType { get; set; }
        public DateTimeOffset? MessageTime { get; set; }
    }

    public class Operation : CatalogObject
    {
        public enum ServerOperationType { DeployProject = 101, StartExecution = 200, ValidateProject = 300, ValidatePackage = 301, ConfigureCatalog = 1000 }
        public enum ServerOperationStatus { Created = 1, Running = 2, Canceled = 3, Failed = 4, Pending = 5, UnexpectTerminated = 6, Success = 7, Stopping = 8, Completion = 9 }

        private Catalog _catalog;
        internal override DbConnection Db => _catalog.Db;

        public long Id { get; private set; }
        public ServerOperationType OperationType { get; private set; }
        public ServerOperationStatus Status { get; private set; }
        public DateTimeOffset? CreatedTime { get; private set; }
        public DateTimeOffset? EndTime { get; private set; }
        public string ObjectName { get; private set; }
        public CatalogCollection<OperationMessage> Messages { get; private set; }
        public Catalog Parent => _catalog;

        public bool Completed => Status == ServerOperationStatus.Success || Status == ServerOperationStatus.Failed || Status == ServerOperationStatus.Canceled
                                 || Status == ServerOperationStatus.UnexpectTerminated || Status == ServerOperationStatus.Completion;

        public string CallerName { get; private set; }
        public string StoppedByName { get; private set; }
        public string Urn => _catalog.Urn + "/Operation[@Id='" + Id + "']";

        internal static Operation Read(Catalog catalog, IDataRecord r, bool execution = false, bool validation = false)
        {
            var op = execution ? new ExecutionOperation() : validation ? new ValidationOperation() : new Operation();
            op._catalog = catalog;
            op.Id = Field<long>(r, "operation_id");
            op.OperationType = (ServerOperationType)Field<int>(r, "operation_type");
            op.Status = (ServerOperationStatus)Field<int>(r, "status");
            op.CreatedTime = Field<DateTimeOffset?>(r, "created_time");
            op.EndTime = Field<DateTimeOffset?>(r, "end_time");
            op.ObjectName = Field<string>(r, "object_name");
            for (int c = 0; c < r.FieldCount; c++)
            {
                if (r.GetName(c) == "caller_name") op.CallerName = Field<string>(r, "caller_name");
                if (r.GetName(c) == "stopped_by_name") op.StoppedByName = Field<string>(r, "stopped_by_name");
            }
            op.Messages = new CatalogCollection<OperationMessage>(
                () => catalog.Query("SELECT operation_message_id, message, message_type, message_time FROM SSISDB.catalog.operation_messages WHERE operation_id = @o",
                    m => new OperationMessage { Id = Field<long>(m, "operation_message_id"), Message = Field<string>(m, "message"), MessageType = Field<short?>(m, "message_type"), MessageTime = Field<DateTimeOffset?>(m, "message_time") },
                    ("@o", (object)op.Id)),
                m => m.Id.ToString());
            return op;
        }

        public void Refresh()
        {
            var status = Query("SELECT status, end_time FROM SSISDB.catalog.operations WHERE operation_id = @o",
                r => (Status: (ServerOperationStatus)Field<int>(r, "status"), End: Field<DateTimeOffset?>(r, "end_time")), ("@o", (object)Id)).FirstOrDefault();
            Status = status.Status;
            EndTime = status.End;
            Messages.Refresh();
        }
    }

    public class ValidationOperation : Operation
    {
        public string FolderName { get; set; }
        public string ProjectName { get; set; }
    }

    public class CatalogFolderCollection : CatalogCollection<CatalogFolder>
    {
        internal CatalogFolderCollection(Func<List<CatalogFolder>> load) : base(load, x => x.Name) { }
    }

    public class ProjectCollection : CatalogCollection<ProjectInfo>
    {
        internal ProjectCollection(Func<List<ProjectInfo>> load) : base(load, x => x.Name) { }
    }

    public class PackageCollection : CatalogCollection<PackageInfo>
    {
        internal PackageCollection(Func<List<PackageInfo>> load) : base(load, x => x.Name) { }
    }

    public class ExecutionOperation : Operation
    {
        public string PackageName => ObjectName;
    }
}
