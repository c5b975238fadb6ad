// Stands in for the connection managers of the SSIS managed runtime (Microsoft.SqlServer.ManagedDTS):
// Connections, ConnectionManager (host of an inner connection manager) and the ConnectionManagerBase class
// that custom connection managers derive from. AcquireConnection returns what the inner class builds.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace Microsoft.SqlServer.Dts.Runtime
{
    /// <summary>Base class of custom connection managers.</summary>
    public abstract class ConnectionManagerBase : DtsObject
    {
        public virtual string ConnectionString { get; set; }
        public virtual object AcquireConnection(object txn) => null;
        public virtual void ReleaseConnection(object connection) { }
        public virtual DTSExecResult Validate(IDTSInfoEvents infoEvents) => DTSExecResult.Success;
        public virtual void Update(ref string ObjectXml) { }
    }

    /// <summary>The connection managers the runtime offers itself ("FILE", "FLATFILE", "OLEDB", "ADO.NET:...", "SMTP", ...).</summary>
    internal class StockConnectionManager : ConnectionManagerBase, IDTSConnectionManagerDatabaseParameters100, ConnectionManagerAdoNet
    {
        private readonly string _kind;
        public StockConnectionManager(string kind) { _kind = kind ?? string.Empty; }

        /// <summary>The FILE connection manager's use of its path (an existing file by default).</summary>
        public DTSFileConnectionUsageType FileUsageType { get; set; }

        private bool IsAdoNet => _kind.StartsWith("ADO.NET", StringComparison.OrdinalIgnoreCase);
        private bool IsOleDb => _kind.StartsWith("OLEDB", StringComparison.OrdinalIgnoreCase);

        public override object AcquireConnection(object txn)
        {
            if (IsAdoNet)
            {
                DbConnection c = new SqlConnection(ConnectionString);
                c.Open();
                return c;
            }
            if (IsOleDb)
            {
                var c = new OleDbConnection(ConnectionString);
                c.Open();
                return c;
            }
            return ConnectionString;
        }

        public override void ReleaseConnection(object connection) => (connection as IDisposable)?.Dispose();

        public object GetConnectionForSchema()
        {
            if (IsOleDb) { var c = new OleDbConnection(ConnectionString); c.Open(); return c; }
            return AcquireConnection(null);
        }
    }

    public class ConnectionManager : DtsObject, IDTSName, IDTSPropertiesProvider, IDTSConnectionManager100, IDTSPackagePath
    {
        public string GetPackagePath() => "\\Package.Connections[" + Name + "]";

        private readonly ConnectionManagerBase _inner;
        private string _connectionString;

        internal ConnectionManager(string creationName, ConnectionManagerBase inner)
        {
            CreationName = creationName;
            _inner = inner;
        }

        public string Name { get; set; }
        public string Description { get; set; }
        public string ID { get; internal set; } = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}";
        public string CreationName { get; }
        public bool DelayValidation { get; set; }
        public bool OfflineMode { get; set; }
        public DTSProtectionLevel ProtectionLevel { get; set; }
        public object InnerObject => _inner;
        public DtsProperties Properties => new DtsProperties(this, _inner);

        public string ConnectionString
        {
            get => _inner != null ? _inner.ConnectionString : _connectionString;
            set { if (_inner != null) _inner.ConnectionString = value; else _connectionString = value; }
        }

        public object AcquireConnection(object txn)
        {
            try { return _inner != null ? _inner.AcquireConnection(txn) : ConnectionString; }
            catch (Exception ex) when (!(ex is DtsException))
            {
                throw new DtsRuntimeException("The AcquireConnection method call to the connection manager \"" + Name + "\" failed. " + ex.Message, ex);
            }
        }

        public void ReleaseConnection(object pConnection) => _inner?.ReleaseConnection(pConnection);

        public DTSExecResult Validate(IDTSInfoEvents infoEvents) => _inner != null ? _inner.Validate(infoEvents) : DTSExecResult.Success;

        public string GetExpression(string propertyName) => Expressions.TryGetValue(propertyName, out var e) ? e : null;
        public void SetExpression(string propertyName, string expression) => Expressions[propertyName] = expression;

        /// <summary>The designer site of the connection manager (none outside a designer).</summary>
        public System.ComponentModel.ISite Site { get; set; }

        public void SaveToXML(ref System.Xml.XmlDocument doc, System.Xml.XmlNode node, IDTSEvents events) => DtsPersist.Save(this, ref doc, node);
        public void LoadFromXML(System.Xml.XmlNode node, IDTSEvents events) => DtsPersist.Load(this, node);
        internal readonly Dictionary<string, string> Expressions = new Dictionary<string, string>();
    }

    public class ConnectionEnumerator : DtsEnumerator<ConnectionManager> { internal ConnectionEnumerator(IList<ConnectionManager> items) : base(items) { } }

    public class Connections : DtsObject, IEnumerable
    {
        private readonly List<ConnectionManager> _items = new List<ConnectionManager>();

        internal Connections() { }

        public int Count => _items.Count;

        public ConnectionManager this[object index]
        {
            get
            {
                var found = Find(index);
                if (found == null) throw new DtsRuntimeException("The connection \"" + index + "\" is not found. This error is thrown by Connections collection when the specific connection element is not found.");
                return found;
            }
        }

        private ConnectionManager Find(object index)
        {
            if (index is string s)
                return _items.FirstOrDefault(c => string.Equals(c.Name, s, StringComparison.OrdinalIgnoreCase))
                       ?? _items.FirstOrDefault(c => string.Equals(c.ID, s, StringComparison.OrdinalIgnoreCase));
            int i = Convert.ToInt32(index);
            return i >= 0 && i < _items.Count ? _items[i] : null;
        }

        public bool Contains(object index) => Find(index) != null;

        /// <summary>Creates a connection manager: a stock one by its creation name, or a custom ConnectionManagerBase class
        /// found by its type name or by the ConnectionType of its DtsConnection attribute.</summary>
        public ConnectionManager Add(string clsid)
        {
            var inner = CreateInner(clsid);
            var cm = new ConnectionManager(clsid, inner) { Name = UniqueName(inner is StockConnectionManager ? clsid.Split(':')[0] : inner.GetType().Name) };
            _items.Add(cm);
            return cm;
        }

        internal void Add(ConnectionManager cm) => _items.Add(cm);

        public void Remove(object index)
        {
            var cm = Find(index) ?? throw new DtsRuntimeException("The connection \"" + index + "\" is not found.");
            _items.Remove(cm);
        }

        public void Join(ConnectionManager connectionManager) => _items.Add(connectionManager);

        private string UniqueName(string baseName)
        {
            string name = baseName;
            for (int i = 1; _items.Any(c => c.Name == name); i++) name = baseName + " " + i;
            return name;
        }

        internal static ConnectionManagerBase CreateInner(string clsid)
        {
            var type = FindConnectionType(clsid);
            if (type != null) return (ConnectionManagerBase)Activator.CreateInstance(type);
            return new StockConnectionManager(clsid);
        }

        private static Type FindConnectionType(string name)
        {
            if (string.IsNullOrEmpty(name)) return null;
            var type = Type.GetType(name, false);
            if (type != null && typeof(ConnectionManagerBase).IsAssignableFrom(type)) return type;
            string shortName = name.Split(',')[0].Trim();
            foreach (var asm in AppDomain.CurrentDomain.GetAssemblies().Where(Application.MayHoldSsisTypes))
            {
                Type[] types;
                try { types = asm.GetTypes(); } catch (System.Reflection.ReflectionTypeLoadException ex) { types = ex.Types.Where(t => t != null).ToArray(); }
                foreach (var t in types)
                {
                    // Under Mono, a type whose base or interfaces can't be loaded (WPF types) throws here: skip it.
                    try
                    {
                        if (!typeof(ConnectionManagerBase).IsAssignableFrom(t) || t.IsAbstract) continue;
                        if (t.FullName == shortName) return t;
                        var attr = (DtsConnectionAttribute)Attribute.GetCustomAttribute(t, typeof(DtsConnectionAttribute));
                        if (attr != null && string.Equals(attr.ConnectionType, name, StringComparison.OrdinalIgnoreCase)) return t;
                    }
                    catch (TypeLoadException) { }
                    catch (System.IO.FileNotFoundException) { }
                }
            }
            return null;
        }

        public ConnectionEnumerator GetEnumerator() => new ConnectionEnumerator(_items.ToList());
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal IEnumerable<ConnectionManager> Items => _items;
    }
}
