// Stands in for the project model of the SSIS managed runtime (Microsoft.SqlServer.ManagedDTS):
// Project opens a project deployment file (.ispac, a zip of .dtsx, .conmgr and .params streams and the
// project manifest) and hands out its packages, connection managers and parameters.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml;

namespace Microsoft.SqlServer.Dts.Runtime
{
    public class Project : DtsObject, IDisposable
    {
        public enum AccessMode { Default = 0, Read = 1, ReadWrite = 2 }

        private const string SsisNs = "www.microsoft.com/SqlServer/SSIS";

        public string Name { get; set; }
        public string Description { get; set; }
        public string ID { get; set; } = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}";
        public string CreatorName { get; set; }
        public int VersionMajor { get; set; } = 1;
        public int VersionMinor { get; set; }
        public int VersionBuild { get; set; }
        public string CreatorComputerName { get; set; } = Environment.MachineName;
        public string VersionComments { get; set; }
        public int FormatVersion { get; set; } = 1;
        public bool OfflineMode { get; set; }
        public DTSProtectionLevel ProtectionLevel { get; set; } = DTSProtectionLevel.EncryptSensitiveWithUserKey;
        public string Password { internal get; set; }
        public PackageItems PackageItems { get; }

        public Project() { PackageItems = new PackageItems { Owner = this }; }
        public ConnectionManagerItems ConnectionManagerItems { get; } = new ConnectionManagerItems();
        public Parameters Parameters { get; } = new Parameters();

        private Stream _stream;

        public static Project CreateProject() => new Project();

        public static Project CreateProject(Stream stream) => new Project { _stream = stream };

        /// <summary>Writes the project (packages, connection managers, parameters) back to the stream it came from.</summary>
        public void Save()
        {
            if (_stream == null || !_stream.CanWrite) throw new DtsRuntimeException("The project has no writable storage to save to.");
            _stream.SetLength(0);
            using (var zip = new ZipArchive(_stream, ZipArchiveMode.Create, true))
            {
                foreach (var item in PackageItems)
                {
                    item.Package.SaveToXML(out string xml, null);
                    Write(zip, item.StreamName, xml);
                }
                foreach (var item in ConnectionManagerItems)
                {
                    var cm = item.ConnectionManager;
                    Write(zip, item.StreamName, "<?xml version=\"1.0\"?><DTS:ConnectionManager xmlns:DTS=\"www.microsoft.com/SqlServer/Dts\" DTS:ObjectName=\"" + System.Security.SecurityElement.Escape(cm.Name) +
                        "\" DTS:DTSID=\"" + cm.ID + "\" DTS:CreationName=\"" + System.Security.SecurityElement.Escape(cm.CreationName) + "\"><DTS:ObjectData><DTS:ConnectionManager DTS:ConnectionString=\"" +
                        System.Security.SecurityElement.Escape(cm.ConnectionString ?? string.Empty) + "\" /></DTS:ObjectData></DTS:ConnectionManager>");
                }
            }
            _stream.Flush();
        }

        private static void Write(ZipArchive zip, string name, string text)
        {
            using (var writer = new StreamWriter(zip.CreateEntry(name).Open())) writer.Write(text);
        }

        public static Project OpenProject(Stream stream) => OpenProject(stream, AccessMode.Default, null, null);

        public static Project OpenProject(string fileName, string password, IDTSEvents events) =>
            OpenProject(new MemoryStream(File.ReadAllBytes(fileName)), AccessMode.Default, password, events);

        public static Project OpenProject(Stream stream, string password) => OpenProject(stream, AccessMode.Default, password, null);

        public static Project OpenProject(Stream stream, AccessMode mode, string password, IDTSEvents events)
        {
            var project = new Project { Password = password, _stream = stream };
            using (var zip = new ZipArchive(stream, ZipArchiveMode.Read, true))
            {
                foreach (var entry in zip.Entries)
                {
                    string name = Uri.UnescapeDataString(entry.FullName);
                    string text;
                    using (var reader = new StreamReader(entry.Open())) text = reader.ReadToEnd();
                    if (name.EndsWith(".dtsx", StringComparison.OrdinalIgnoreCase)) project.PackageItems.Add(new PackageItem(project, name, text));
                    else if (name.EndsWith(".conmgr", StringComparison.OrdinalIgnoreCase)) project.ConnectionManagerItems.Add(ReadConnection(name, text));
                    else if (name.EndsWith(".params", StringComparison.OrdinalIgnoreCase)) ReadParameters(project.Parameters, text);
                    else if (name.EndsWith(".manifest", StringComparison.OrdinalIgnoreCase)) ReadManifest(project, text);
                }
            }
            return project;
        }

        internal static ConnectionManagerItem ReadConnection(string streamName, string xml)
        {
            var doc = new XmlDocument();
            doc.LoadXml(xml);
            var e = doc.DocumentElement;
            string creation = DtsxReader.Prop(e, "CreationName") ?? string.Empty;
            ConnectionManagerBase inner;
            try { inner = Connections.CreateInner(creation); }
            catch (MissingMethodException) { inner = new StockConnectionManager(creation); }
            var cm = new ConnectionManager(creation, inner) { Name = DtsxReader.Prop(e, "ObjectName"), Description = DtsxReader.Prop(e, "Description") };
            cm.ID = DtsxReader.Prop(e, "DTSID") ?? cm.ID;
            var data = e.ChildNodes.OfType<XmlElement>().FirstOrDefault(c => c.LocalName == "ObjectData")?.ChildNodes.OfType<XmlElement>().FirstOrDefault();
            if (data != null && !(inner is IDTSComponentPersist)) cm.ConnectionString = DtsxReader.Prop(data, "ConnectionString");
            else if (data != null) ((IDTSComponentPersist)inner).LoadFromXML(data, null);
            return new ConnectionManagerItem(streamName, cm);
        }

        private static void ReadParameters(Parameters parameters, string xml)
        {
            var doc = new XmlDocument();
            doc.LoadXml(xml);
            foreach (XmlElement p in doc.GetElementsByTagName("Parameter", SsisNs))
            {
                string name = p.GetAttribute("Name", SsisNs);
                var props = p.GetElementsByTagName("Property", SsisNs).Cast<XmlElement>().ToDictionary(x => x.GetAttribute("Name", SsisNs), x => x.InnerText);
                var parameter = parameters.Add(name, props.TryGetValue("DataType", out var dt) && int.TryParse(dt, out var code) ? (TypeCode)code : TypeCode.String);
                if (props.TryGetValue("Value", out var value)) parameter.Value = value;
                if (props.TryGetValue("ID", out var id)) parameter.ID = id;
                if (props.TryGetValue("Description", out var description)) parameter.Description = description;
                parameter.Required = props.TryGetValue("Required", out var required) && required == "1";
                parameter.Sensitive = props.TryGetValue("Sensitive", out var sensitive) && sensitive == "1";
            }
        }

        private static void ReadManifest(Project project, string xml)
        {
            var doc = new XmlDocument();
            doc.LoadXml(xml);
            var root = doc.DocumentElement;
            if (root == null) return;
            if (Enum.TryParse(root.GetAttribute("ProtectionLevel", SsisNs), out DTSProtectionLevel level)) project.ProtectionLevel = level;
            foreach (XmlElement p in root.ChildNodes.OfType<XmlElement>().Where(x => x.LocalName == "Properties").SelectMany(x => x.ChildNodes.OfType<XmlElement>()))
            {
                string n = p.GetAttribute("Name", SsisNs);
                if (n == "Name") project.Name = p.InnerText;
                else if (n == "Description") project.Description = p.InnerText;
                else if (n == "ID") project.ID = p.InnerText;
                else if (n == "CreatorName") project.CreatorName = p.InnerText;
                else if (n == "VersionMajor" && int.TryParse(p.InnerText, out var major)) project.VersionMajor = major;
                else if (n == "VersionMinor" && int.TryParse(p.InnerText, out var minor)) project.VersionMinor = minor;
                else if (n == "VersionComments") project.VersionComments = p.InnerText;
                else if (n == "FormatVersion" && int.TryParse(p.InnerText, out var format)) project.FormatVersion = format;
            }
        }

        public void Dispose() { }
    }

    public class PackageItem : DtsObject
    {
        private readonly Project _project;
        private readonly string _xml;
        private Package _package;

        internal PackageItem(Project project, string streamName, string xml) { _project = project; StreamName = streamName; _xml = xml; }

        internal PackageItem(Project project, string streamName, Package package) { _project = project; StreamName = streamName; _package = package; }

        public string StreamName { get; }
        public bool EntryPoint { get; set; } = true;
        public PackageItemState State => _package == null ? PackageItemState.Unloaded : PackageItemState.Loaded;
        public Package Package => _package ?? (_package = LoadPackage(null));

        public Package LoadPackage(IDTSEvents events)
        {
            if (_xml == null) return _package;
            var package = new Package { Project = _project, PackagePassword = _project.Password };
            DtsxReader.Load(package, _xml, events);
            return _package = package;
        }
    }

    public enum PackageItemState { Unloaded = 0, Loaded = 1, Unknown = Unloaded, PackageLoaded = Loaded, Valid = Loaded }

    public class PackageItems : DtsObject, IEnumerable<PackageItem>
    {
        private readonly List<PackageItem> _items = new List<PackageItem>();
        public int Count => _items.Count;
        public PackageItem this[object index] => index is string s ? _items.First(p => string.Equals(p.StreamName, s, StringComparison.OrdinalIgnoreCase)) : _items[Convert.ToInt32(index)];
        internal void Add(PackageItem item) => _items.Add(item);
        internal Project Owner;
        public PackageItem Add(Package package, string streamName) { var item = new PackageItem(Owner, streamName, package); package.Project = Owner; _items.Add(item); return item; }
        public IEnumerator<PackageItem> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
    }

    public class ConnectionManagerItem : DtsObject
    {
        internal ConnectionManagerItem(string streamName, ConnectionManager cm) { StreamName = streamName; ConnectionManager = cm; }
        public string StreamName { get; }
        public ConnectionManager ConnectionManager { get; }

        /// <summary>Reads the connection manager's settings from a .conmgr document.</summary>
        public void Load(IDTSEvents events, Stream stream)
        {
            string xml;
            using (var reader = new StreamReader(stream)) xml = reader.ReadToEnd();
            var read = Project.ReadConnection(StreamName, xml).ConnectionManager;
            ConnectionManager.Name = read.Name;
            ConnectionManager.Description = read.Description;
            ConnectionManager.ID = read.ID;
            ConnectionManager.ConnectionString = read.ConnectionString;
        }
    }

    public class ConnectionManagerItems : DtsObject, IEnumerable<ConnectionManagerItem>
    {
        private readonly List<ConnectionManagerItem> _items = new List<ConnectionManagerItem>();
        public int Count => _items.Count;
        public ConnectionManagerItem this[object index] => index is string s ? _items.First(p => string.Equals(p.StreamName, s, StringComparison.OrdinalIgnoreCase)) : _items[Convert.ToInt32(index)];
        internal void Add(ConnectionManagerItem item) => _items.Add(item);

        public ConnectionManagerItem Add(string creationName, string streamName)
        {
            var item = new ConnectionManagerItem(streamName, new ConnectionManager(creationName, Connections.CreateInner(creationName)) { Name = Path.GetFileNameWithoutExtension(streamName) });
            _items.Add(item);
            return item;
        }
        public IEnumerator<ConnectionManagerItem> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
    }
}
