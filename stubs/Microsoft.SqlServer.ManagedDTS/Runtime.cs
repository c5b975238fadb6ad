// Stands in for the rest of the SSIS managed runtime (Microsoft.SqlServer.ManagedDTS) that the callers use:
// Package, Application (load and save .dtsx files), property access by name, the attributes that mark tasks
// and connection managers, the exceptions, and DtsConvert between the managed and the "100" interfaces.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace Microsoft.SqlServer.Dts.Runtime
{
    public class Package : Sequence, IDTSPackage100, IDisposable
    {
        public Package()
        {
            Name = "Package";
            CreationName = "Microsoft.Package";
            Connections = new Connections();
        }

        public Connections Connections { get; }
        public DTSProtectionLevel ProtectionLevel { get; set; } = DTSProtectionLevel.EncryptSensitiveWithUserKey;
        public string PackagePassword { set; internal get; }
        public int VersionMajor { get; set; } = 1;
        public int VersionMinor { get; set; }
        public int VersionBuild { get; set; }
        public string VersionComments { get; set; }
        public string VersionGUID { get; set; } = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}";
        public string CreatorName { get; set; } = Environment.UserName;
        public string CreatorComputerName { get; set; } = Environment.MachineName;
        public DateTime CreationDate { get; set; } = DateTime.Now;
        public int PackageFormatVersion { get; internal set; } = 8;
        public bool OfflineMode { get; set; }
        public Configurations Configurations { get; } = new Configurations();
        public LogProviders LogProviders { get; } = new LogProviders();
        public Parameters Parameters { get; } = new Parameters();
        public ExtendedProperties ExtendedProperties { get; } = new ExtendedProperties();
        public DtsErrors Errors { get; } = new DtsErrors();
        public DtsWarnings Warnings { get; } = new DtsWarnings();
        public Project Project { get; internal set; }
        public string DesignTimeProperties { get; set; }
        public System.Security.Cryptography.X509Certificates.X509Certificate CertificateObject { get; set; }
        public PackageUpgradeOptions PackageUpgradeOptions { get; set; } = new PackageUpgradeOptions();
        public bool CheckSignatureOnLoad { get; set; }
        public bool IgnoreConfigurationsOnLoad { get; set; }
        public void Dispose() { }

        public DTSExecResult Execute(Connections connections, Variables variables, IDTSEvents events, IDTSLogging log, object transaction, bool dummy) =>
            Execute(connections, variables, events, log, transaction);

        public void LoadFromXML(string packageXml, IDTSEvents events) => DtsxReader.Load(this, packageXml, events);

        public void SaveToXML(out string packageXml, IDTSEvents events) => packageXml = DtsxWriter.Save(this);
    }

    public class PackageUpgradeOptions : DtsObject
    {
        public bool RegeneratePackageID { get; set; }
        public bool UpgradeConnectionProviders { get; set; }
    }

    public class Configurations : DtsObject, IEnumerable
    {
        private readonly List<Configuration> _items = new List<Configuration>();
        public int Count => _items.Count;
        public Configuration Add() { var c = new Configuration(); _items.Add(c); return c; }
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class Configuration : DtsObject, IDTSName
    {
        public string ID { get; } = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}";
        public string CreationName => string.Empty;
        public string Name { get; set; }
        public string Description { get; set; }
        public string ConfigurationString { get; set; }
        public DTSConfigurationType ConfigurationType { get; set; }
        public string PackagePath { get; set; }
    }

    public enum DTSConfigurationType { ConfigFile = 1, EnvVariable = 2, RegEntry = 3, ParentVariable = 4, SqlServer = 5, IConfigFile = 6, IRegEntry = 7, IParentVariable = 8, ISqlServer = 9 }

    public class LogProviders : DtsObject, IEnumerable
    {
        private readonly List<LogProvider> _items = new List<LogProvider>();
        public int Count => _items.Count;
        public LogProvider Add(string logProviderClsid) { var l = new LogProvider { CreationName = logProviderClsid }; _items.Add(l); return l; }
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class LogProvider : DtsObject, IDTSName, IDTSPropertiesProvider
    {
        private readonly Dictionary<string, string> _expressions = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public DtsProperties Properties => new DtsProperties(this);
        public string GetExpression(string propertyName) => _expressions.TryGetValue(propertyName, out var e) ? e : null;
        public void SetExpression(string propertyName, string expression) => _expressions[propertyName] = expression;
        public string ID { get; set; } = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}";
        public string Name { get; set; }
        public string Description { get; set; }
        public string CreationName { get; set; }
    }

    public class SelectedLogProviders : DtsObject, IEnumerable
    {
        private readonly List<LogProvider> _items = new List<LogProvider>();
        public int Count => _items.Count;
        public void Add(LogProvider logProvider) => _items.Add(logProvider);
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class ExtendedProperty : DtsObject, IDTSName
    {
        public string Description { get; set; }
        public string CreationName => string.Empty;
        public TypeCode DataType => Value == null ? TypeCode.Empty : Type.GetTypeCode(Value.GetType());
        public string Name { get; set; }
        public string Namespace { get; set; }
        public object Value { get; set; }
        public string ID { get; set; } = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}";
    }

    public class ExtendedProperties : DtsObject, IEnumerable
    {
        private readonly List<ExtendedProperty> _items = new List<ExtendedProperty>();
        public int Count => _items.Count;
        public ExtendedProperty this[object index] => index is string s ? _items.First(e => e.Name == s) : _items[Convert.ToInt32(index)];
        public ExtendedProperty Add() { var e = new ExtendedProperty(); _items.Add(e); return e; }
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class Parameter : DtsObject, IDTSName
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public string ID { get; set; } = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}";
        public string CreationName => string.Empty;
        public TypeCode DataType { get; set; }
        public object Value { get; set; }
        public bool Required { get; set; }
        public bool Sensitive { get; set; }
        public bool IncludeInDebugDump { get; set; } = true;
        public object GetSensitiveValue() => Value;
        public void LoadFromXML(System.Xml.XmlNode node, IDTSEvents events) => DtsPersist.Load(this, node);
    }

    public class Parameters : DtsObject, IEnumerable
    {
        private readonly List<Parameter> _items = new List<Parameter>();
        public int Count => _items.Count;
        public Parameter this[object index] => index is string s ? _items.First(p => p.Name == s) : _items[Convert.ToInt32(index)];
        public Parameter Add(string parameterName, TypeCode dataType) { var p = new Parameter { Name = parameterName, DataType = dataType }; _items.Add(p); return p; }
        public bool Contains(object index) => index is string s ? _items.Any(p => p.Name == s) : Convert.ToInt32(index) < _items.Count;
        public void Remove(object index) => _items.Remove(this[index]);
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class DtsError : DtsObject
    {
        public int ErrorCode { get; set; }
        public string Description { get; set; }
        public string Source { get; set; }
        public string SubComponent { get; set; }
    }

    public class DtsErrors : DtsObject, IEnumerable
    {
        internal readonly List<DtsError> Items = new List<DtsError>();
        public int Count => Items.Count;
        public DtsError this[int index] => Items[index];
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    public class DtsWarning : DtsObject
    {
        public int WarningCode { get; set; }
        public string Description { get; set; }
        public string Source { get; set; }
        public string SubComponent { get; set; }
    }

    public class DtsWarnings : DtsObject, IEnumerable
    {
        internal readonly List<DtsWarning> Items = new List<DtsWarning>();
        public int Count => Items.Count;
        public DtsWarning this[int index] => Items[index];
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    /// <summary>A property of a runtime object, read and written by reflection on the object (or on the object it hosts).</summary>
    public class DtsProperty : DtsObject
    {
        private readonly PropertyInfo _info;
        internal DtsProperty(PropertyInfo info) { _info = info; }
        public string Name => _info.Name;
        public TypeCode Type => System.Type.GetTypeCode(_info.PropertyType);
        public bool Get => _info.CanRead;
        public bool Set => _info.CanWrite;
        public bool Sensitive => false;

        private object Target(object o) => o is TaskHost th && _info.DeclaringType.IsInstanceOfType(th.InnerObject) && !_info.DeclaringType.IsInstanceOfType(o) ? th.InnerObject
                                         : o is ConnectionManager cm && !_info.DeclaringType.IsInstanceOfType(o) ? cm.InnerObject : o;

        public object GetValue(object o) => _info.GetValue(Target(o), null);

        public void SetValue(object o, object value)
        {
            var type = Nullable.GetUnderlyingType(_info.PropertyType) ?? _info.PropertyType;
            object v = value;
            if (value != null && !type.IsInstanceOfType(value))
                v = type.IsEnum ? (value is string s ? Enum.Parse(type, s) : Enum.ToObject(type, value)) : Convert.ChangeType(value, type, System.Globalization.CultureInfo.InvariantCulture);
            _info.SetValue(Target(o), v, null);
        }
    }

    public class DtsProperties : DtsObject, IEnumerable
    {
        private readonly List<DtsProperty> _items;

        internal DtsProperties(object host, object inner = null)
        {
            var props = new List<PropertyInfo>();
            foreach (var source in new[] { host, inner })
                if (source != null)
                    foreach (var p in source.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
                        if (p.GetIndexParameters().Length == 0 && !props.Any(x => x.Name == p.Name)) props.Add(p);
            _items = props.Select(p => new DtsProperty(p)).ToList();
        }

        public int Count => _items.Count;

        public DtsProperty this[object index]
        {
            get
            {
                if (index is string s)
                    return _items.FirstOrDefault(p => string.Equals(p.Name, s, StringComparison.OrdinalIgnoreCase))
                           ?? throw new DtsRuntimeException("The property \"" + s + "\" cannot be found.");
                return _items[Convert.ToInt32(index)];
            }
        }

        public bool Contains(object index) => index is string s ? _items.Any(p => string.Equals(p.Name, s, StringComparison.OrdinalIgnoreCase)) : Convert.ToInt32(index) < _items.Count;
        public IEnumerator<DtsProperty> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
    }

    /// <summary>Thrown when a project is opened with a wrong password or its data cannot be read.</summary>
    public class DtsInvalidProjectPasswordOrDataException : DtsException
    {
        public DtsInvalidProjectPasswordOrDataException() { }
        public DtsInvalidProjectPasswordOrDataException(string message) : base(message) { }
    }

    /// <summary>An events sink that ignores everything; callers derive from it or pass it where events are required.</summary>
    public class DefaultEvents : IDTSEvents
    {
        public virtual void OnPreValidate(Executable exec, ref bool fireAgain) { }
        public virtual void OnPostValidate(Executable exec, ref bool fireAgain) { }
        public virtual void OnPreExecute(Executable exec, ref bool fireAgain) { }
        public virtual void OnPostExecute(Executable exec, ref bool fireAgain) { }
        public virtual void OnWarning(DtsObject source, int warningCode, string subComponent, string description, string helpFile, int helpContext, string idofInterfaceWithError) { }
        public virtual void OnInformation(DtsObject source, int informationCode, string subComponent, string description, string helpFile, int helpContext, string idofInterfaceWithError, ref bool fireAgain) { }
        public virtual bool OnError(DtsObject source, int errorCode, string subComponent, string description, string helpFile, int helpContext, string idofInterfaceWithError) => false;
        public virtual void OnTaskFailed(TaskHost taskHost) { }
        public virtual void OnProgress(TaskHost taskHost, string progressDescription, int percentComplete, int progressCountLow, int progressCountHigh, string subComponent, ref bool fireAgain) { }
        public virtual bool OnQueryCancel() => false;
        public virtual void OnExecutionStatusChanged(Executable exec, DTSExecStatus newStatus, ref bool fireAgain) { }
        public virtual void OnVariableValueChanged(DtsContainer DtsContainer, Variable variable, ref bool fireAgain) { }
        public virtual void OnCustomEvent(TaskHost taskHost, string eventName, string eventText, ref object[] arguments, string subComponent, ref bool fireAgain) { }
        public virtual void OnBreakpointHit(IDTSBreakpointSite breakpointSite, BreakpointTarget breakpointTarget) { }
    }

    public class DtsException : Exception
    {
        public DtsException() { }
        public DtsException(string message) : base(message) { }
        public DtsException(string message, Exception innerException) : base(message, innerException) { }
        public int ErrorCode => HResult;
    }

    public class DtsRuntimeException : DtsException
    {
        public DtsRuntimeException(string message) : base(message) { }
        public DtsRuntimeException(string message, Exception innerException) : base(message, innerException) { }
    }

    public class DtsTaskException : DtsException
    {
        public DtsTaskException() { }
        public DtsTaskException(string message) : base(message) { }
        public DtsTaskException(string message, Exception innerException) : base(message, innerException) { }
    }

    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public sealed class DtsTaskAttribute : Attribute
    {
        public string DisplayName { get; set; }
        public string Description { get; set; }
        public string TaskType { get; set; }
        public string TaskContact { get; set; }
        public string IconResource { get; set; }
        public string UITypeName { get; set; }
        public Type LocalizationType { get; set; }
    }

    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public sealed class DtsConnectionAttribute : Attribute
    {
        public string ConnectionType { get; set; }
        public string DisplayName { get; set; }
        public string Description { get; set; }
        public string ConnectionContact { get; set; }
        public string UITypeName { get; set; }
        public Type LocalizationType { get; set; }
    }

    /// <summary>Converts between the managed runtime classes and the "100" interfaces.</summary>
    public static class DtsConvert
    {
        public static IDTSConnectionManager100 GetExtendedInterface(ConnectionManager connectionManager) => connectionManager;
        public static IDTSVariableDispenser100 GetExtendedInterface(VariableDispenser variableDispenser) => variableDispenser;
        public static IDTSVariables100 GetExtendedInterface(Variables variables) => variables;
        public static IDTSPackage100 GetExtendedInterface(Package package) => package;
        public static IDTSComponentEvents100 GetExtendedInterface(IDTSComponentEvents events) => events == null ? null : new ComponentEvents100(events);
        public static ConnectionManager GetWrapper(IDTSConnectionManager100 connectionManager) => (ConnectionManager)connectionManager;
        public static Variables GetWrapper(IDTSVariables100 variables) => (Variables)variables;
        public static VariableDispenser GetWrapper(IDTSVariableDispenser100 variableDispenser) => (VariableDispenser)variableDispenser;
        public static ConnectionManager ToConnectionManager(IDTSConnectionManager100 connectionManager) => (ConnectionManager)connectionManager;

        private sealed class ComponentEvents100 : IDTSComponentEvents100
        {
            private readonly IDTSComponentEvents _events;
            public ComponentEvents100(IDTSComponentEvents events) { _events = events; }
            public void FireError(int errorCode, string subComponent, string description, string helpFile, int helpContext, out bool pbCancel)
            {
                _events.FireError(errorCode, subComponent, description, helpFile, helpContext);
                pbCancel = false;
            }
            public void FireWarning(int warningCode, string subComponent, string description, string helpFile, int helpContext) => _events.FireWarning(warningCode, subComponent, description, helpFile, helpContext);
            public void FireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool pbFireAgain) => _events.FireInformation(informationCode, subComponent, description, helpFile, helpContext, ref pbFireAgain);
            public void FireProgress(string progressDescription, int percentComplete, int progressCountLow, int progressCountHigh, string subComponent, ref bool pbFireAgain) => _events.FireProgress(progressDescription, percentComplete, progressCountLow, progressCountHigh, subComponent, ref pbFireAgain);
            public void FireCustomEvent(string eventName, string eventText, ref object[] arguments, string subComponent, ref bool pbFireAgain) => _events.FireCustomEvent(eventName, eventText, ref arguments, subComponent, ref pbFireAgain);
        }
    }

    /// <summary>Loads and saves packages. Only files are served here: there is no SQL Server (msdb) or SSIS service.</summary>
    public class Application : DtsObject
    {
        public string PackagePassword { get; set; }

        public Package LoadPackage(string fileName, IDTSEvents events)
        {
            var package = new Package { PackagePassword = PackagePassword };
            DtsxReader.Load(package, File.ReadAllText(fileName), events);
            return package;
        }

        public Package LoadPackage(string fileName, IDTSEvents events, bool loadNeutral) => LoadPackage(fileName, events);

        public void SaveToXml(string fileName, Package package, IDTSEvents events) => File.WriteAllText(fileName, DtsxWriter.Save(package));

        public Package LoadFromSqlServer(string packagePath, string serverName, string serverUserName, string serverPassword, IDTSEvents events) =>
            throw new DtsRuntimeException("Cannot connect to SQL Server \"" + serverName + "\" to load package \"" + packagePath + "\": no SQL Server is reachable.");

        public Package LoadFromDtsServer(string sPackagePath, string sServerName, IDTSEvents pEvents) =>
            throw new DtsRuntimeException("Cannot connect to the Integration Services service on \"" + sServerName + "\".");

        public PackageInfos GetPackageInfos(string strFolder, string serverName, string serverUserName, string serverPassword) =>
            throw new DtsRuntimeException("Cannot connect to SQL Server \"" + serverName + "\".");

        public PackageInfos GetDtsServerPackageInfos(string sFolder, string sServer) =>
            throw new DtsRuntimeException("Cannot connect to the Integration Services service on \"" + sServer + "\".");

        /// <summary>Loads a package from msdb over an open connection (sysssispackages).</summary>
        public Package LoadFromSqlServer2(string packagePath, object connection, IDTSEvents events)
        {
            var conn = connection as System.Data.Common.DbConnection ?? throw new DtsRuntimeException("No connection to SQL Server was given.");
            string folder = Path.GetDirectoryName(packagePath.Replace('/', '\\'))?.Replace('\\', '/').Trim('/') ?? string.Empty;
            string name = Path.GetFileName(packagePath.Replace('\\', '/'));
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = MsdbFolderCte + "SELECT CAST(CAST(p.packagedata AS VARBINARY(MAX)) AS VARCHAR(MAX)) FROM msdb.dbo.sysssispackages p JOIN f ON f.folderid = p.folderid WHERE f.path = @folder AND p.name = @name";
                AddParameter(cmd, "@folder", folder);
                AddParameter(cmd, "@name", name);
                var xml = cmd.ExecuteScalar() as string ?? throw new DtsRuntimeException("The package \"" + packagePath + "\" was not found in msdb.");
                var package = new Package { PackagePassword = PackagePassword };
                DtsxReader.Load(package, xml, events);
                return package;
            }
        }

        /// <summary>Lists the packages and folders of an msdb folder over an open connection.</summary>
        public PackageInfos GetPackageInfos2(string strFolder, object connection)
        {
            var conn = connection as System.Data.Common.DbConnection ?? throw new DtsRuntimeException("No connection to SQL Server was given.");
            string folder = (strFolder ?? string.Empty).Replace('\\', '/').Trim('/');
            var infos = new PackageInfos();
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = MsdbFolderCte +
                    "SELECT c.foldername, NULL, NULL, 1 FROM msdb.dbo.sysssispackagefolders c JOIN f ON f.folderid = c.parentfolderid WHERE f.path = @folder " +
                    "UNION ALL SELECT p.name, p.description, CAST(p.id AS NVARCHAR(40)), 0 FROM msdb.dbo.sysssispackages p JOIN f ON f.folderid = p.folderid WHERE f.path = @folder";
                AddParameter(cmd, "@folder", folder);
                using (var reader = cmd.ExecuteReader())
                    while (reader.Read())
                        infos.Add(new PackageInfo
                        {
                            Name = reader.GetString(0), Folder = strFolder, Description = reader.IsDBNull(1) ? null : reader.GetString(1),
                            PackageID = reader.IsDBNull(2) ? null : reader.GetString(2),
                            Flags = reader.GetInt32(3) == 1 ? DTSPackageInfoFlags.Folder : DTSPackageInfoFlags.Package
                        });
            }
            return infos;
        }

        private const string MsdbFolderCte =
            "WITH f (folderid, path) AS (SELECT folderid, CAST('' AS NVARCHAR(4000)) FROM msdb.dbo.sysssispackagefolders WHERE parentfolderid IS NULL " +
            "UNION ALL SELECT c.folderid, CAST(CASE WHEN f.path = '' THEN c.foldername ELSE f.path + '/' + c.foldername END AS NVARCHAR(4000)) FROM msdb.dbo.sysssispackagefolders c JOIN f ON c.parentfolderid = f.folderid) ";

        private static void AddParameter(System.Data.Common.DbCommand cmd, string name, object value)
        {
            var p = cmd.CreateParameter();
            p.ParameterName = name;
            p.Value = value;
            cmd.Parameters.Add(p);
        }

        /// <summary>The tasks of the loaded assemblies (classes derived from Task that carry DtsTask).</summary>
        public TaskInfos TaskInfos => new TaskInfos(LoadedTypes()
            .Where(t => typeof(Task).IsAssignableFrom(t) && !t.IsAbstract && Attribute.IsDefined(t, typeof(DtsTaskAttribute)))
            .Select(t => { var a = (DtsTaskAttribute)Attribute.GetCustomAttribute(t, typeof(DtsTaskAttribute)); return new TaskInfo { Name = a.DisplayName, Description = a.Description, CreationName = t.AssemblyQualifiedName, ID = t.AssemblyQualifiedName, TaskType = a.TaskType, UITypeName = a.UITypeName }; }));

        /// <summary>The data flow components of the loaded assemblies (classes that carry DtsPipelineComponent).</summary>
        public PipelineComponentInfos PipelineComponentInfos => new PipelineComponentInfos(LoadedTypes()
            .Select(t => (Type: t, Attr: t.GetCustomAttributes(false).FirstOrDefault(a => a.GetType().Name == "DtsPipelineComponentAttribute")))
            .Where(x => x.Attr != null)
            .Select(x => new PipelineComponentInfo
            {
                Name = x.Attr.GetType().GetProperty("DisplayName")?.GetValue(x.Attr, null) as string,
                Description = x.Attr.GetType().GetProperty("Description")?.GetValue(x.Attr, null) as string,
                IconResource = x.Attr.GetType().GetProperty("IconResource")?.GetValue(x.Attr, null) as string,
                CreationName = x.Type.AssemblyQualifiedName,
                ID = x.Type.AssemblyQualifiedName
            }));

        // Only assemblies built against this runtime can hold tasks or components; the others are not looked into
        // (under Mono, asking a type whose fields need a missing assembly such as WPF can bring the runtime down).
        internal static bool MayHoldSsisTypes(Assembly a) =>
            a == typeof(Application).Assembly || a.GetReferencedAssemblies().Any(n => n.Name == typeof(Application).Assembly.GetName().Name);

        private static IEnumerable<Type> LoadedTypes() => AppDomain.CurrentDomain.GetAssemblies().Where(MayHoldSsisTypes).SelectMany(a =>
        {
            try { return a.GetTypes(); }
            catch (ReflectionTypeLoadException ex) { return ex.Types.Where(t => t != null).ToArray(); }
        });
    }

    public class PackageInfo : DtsObject
    {
        public string Name { get; set; }
        public string Folder { get; set; }
        public string Description { get; set; }
        public string PackageID { get; set; }
        public DTSPackageInfoFlags Flags { get; set; }
        public DateTime CreationDate { get; set; }
        public int VersionMajor { get; set; }
        public int VersionMinor { get; set; }
        public int VersionBuild { get; set; }
        public string VersionComments { get; set; }
        public string VersionGUID { get; set; }
    }

    public class PackageInfoEnumerator : DtsEnumerator<PackageInfo> { internal PackageInfoEnumerator(IList<PackageInfo> items) : base(items) { } }

    public class TaskInfo : DtsObject, IDTSName
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public string ID { get; set; }
        public string CreationName { get; set; }
        string IDTSName.ID => ID;
        string IDTSName.CreationName => CreationName;
        public string TaskType { get; set; }
        public string UITypeName { get; set; }
        public string IconFile { get; set; }
        public string IconResource { get; set; }
    }

    public class TaskInfos : DtsObject, IEnumerable
    {
        private readonly List<TaskInfo> _items;
        internal TaskInfos(IEnumerable<TaskInfo> items) { _items = items.ToList(); }
        public int Count => _items.Count;
        public TaskInfo this[object index] => index is string s ? _items.First(t => t.Name == s || t.ID == s) : _items[Convert.ToInt32(index)];
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class PipelineComponentInfo : DtsObject, IDTSName
    {
        public string IconResource { get; set; }
        public string IconFile { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string ID { get; set; }
        public string CreationName { get; set; }
        string IDTSName.ID => ID;
        string IDTSName.CreationName => CreationName;
    }

    public class PipelineComponentInfos : DtsObject, IEnumerable
    {
        private readonly List<PipelineComponentInfo> _items;
        internal PipelineComponentInfos(IEnumerable<PipelineComponentInfo> items) { _items = items.ToList(); }
        public int Count => _items.Count;
        public PipelineComponentInfo this[object index] => index is string s ? _items.First(t => t.Name == s || t.ID == s) : _items[Convert.ToInt32(index)];
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    [Flags]
    public enum DTSPackageInfoFlags { Package = 0, Folder = 1 }

    public class PackageInfos : DtsObject, IEnumerable
    {
        private readonly List<PackageInfo> _items = new List<PackageInfo>();
        public int Count => _items.Count;
        public PackageInfo this[object index] => _items[Convert.ToInt32(index)];
        internal void Add(PackageInfo info) => _items.Add(info);
        public PackageInfoEnumerator GetEnumerator() => new PackageInfoEnumerator(_items.ToList());
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>Saves and loads a runtime object's settable properties (and its inner object's own XML) as a DTS element.</summary>
    internal static class DtsPersist
    {
        public static void Save(DtsObject o, ref System.Xml.XmlDocument doc, System.Xml.XmlNode node)
        {
            if (doc == null) doc = new System.Xml.XmlDocument();
            var e = doc.CreateElement("DTS", o.GetType().Name, DtsxReader.Ns);
            foreach (var p in o.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (!p.CanRead || !p.CanWrite || p.GetIndexParameters().Length > 0) continue;
                var t = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
                if (!(t.IsPrimitive || t.IsEnum || t == typeof(string) || t == typeof(DateTime))) continue;
                var value = p.GetValue(o, null);
                if (value != null) e.SetAttribute(p.Name, DtsxReader.Ns, Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
            }
            object inner = (o as TaskHost)?.InnerObject ?? (o as ConnectionManager)?.InnerObject;
            if (inner is IDTSComponentPersist persist)
            {
                var holder = new System.Xml.XmlDocument();
                persist.SaveToXML(holder, null);
                if (holder.DocumentElement != null) e.AppendChild(doc.ImportNode(holder.DocumentElement, true));
            }
            (node ?? (System.Xml.XmlNode)doc).AppendChild(e);
        }

        public static void Load(DtsObject o, System.Xml.XmlNode node)
        {
            var e = node as System.Xml.XmlElement ?? (node as System.Xml.XmlDocument)?.DocumentElement;
            if (e == null) return;
            if (e.LocalName != o.GetType().Name) e = e.ChildNodes.OfType<System.Xml.XmlElement>().FirstOrDefault(x => x.LocalName == o.GetType().Name) ?? e;
            foreach (System.Xml.XmlAttribute a in e.Attributes)
            {
                var p = o.GetType().GetProperty(a.LocalName, BindingFlags.Public | BindingFlags.Instance);
                if (p == null || !p.CanWrite) continue;
                var t = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
                p.SetValue(o, t.IsEnum ? Enum.Parse(t, a.Value) : Convert.ChangeType(a.Value, t, System.Globalization.CultureInfo.InvariantCulture), null);
            }
            object inner = (o as TaskHost)?.InnerObject ?? (o as ConnectionManager)?.InnerObject;
            var child = e.ChildNodes.OfType<System.Xml.XmlElement>().FirstOrDefault();
            if (inner is IDTSComponentPersist persist && child != null) persist.LoadFromXML(child, null);
        }
    }
}
