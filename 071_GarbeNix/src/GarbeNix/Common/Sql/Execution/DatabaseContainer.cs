using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.Sql.Execution
{
    /// <summary>
    /// The scripts that create a database at its latest version, the migration steps that bring
    /// an older database up to it, the extended property that holds a database's version, and
    /// the oldest server version the scripts run on.
    /// </summary>
    public class DatabaseContainer : IXElementSerializable
    {
        public DatabaseContainer()
        {
            CreateScripts = new List<string>();
            Versions = new List<DatabaseVersion>();
        }

        public DatabaseContainer(SqlServerVersion minimumCompatibleServerVersion, int latestVersion, IEnumerable<string> createScripts,
                                 IEnumerable<DatabaseVersion> versions, string versioningPropertyName)
        {
            MinimumCompatibleServerVersion = minimumCompatibleServerVersion;
            LatestVersion = latestVersion;
            CreateScripts = createScripts.ToList();
            Versions = versions.OrderBy(x => x.Version).ToList();
            VersioningPropertyName = versioningPropertyName;
        }

        public IEnumerable<string> CreateScripts { get; private set; }

        public int LatestVersion { get; private set; }

        public SqlServerVersion MinimumCompatibleServerVersion { get; private set; }

        public string VersioningPropertyName { get; private set; }

        public IEnumerable<DatabaseVersion> Versions { get; private set; }

        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            element.ParseChildAttribute("latestVersion", XAttributeParsers.Int32(x => LatestVersion = x));
            element.ParseChildAttribute("minimumCompatibleServerVersion", XAttributeParsers.Enumeration<SqlServerVersion>(x => MinimumCompatibleServerVersion = x));
            element.StoreChildAttribute("versioningPropertyName", x => VersioningPropertyName = x);

            var createScripts = element.Elements("CreateScripts").FirstOrDefault();
            CreateScripts = createScripts == null ? new List<string>() : createScripts.Elements().Select(x => x.Value).ToList();

            var versions = element.Elements("Versions").FirstOrDefault();
            Versions = versions == null ? new List<DatabaseVersion>() : versions.Elements().Select(x => new DatabaseVersion(x)).OrderBy(x => x.Version).ToList();
        }

        public XElement ToXElement()
        {
            var createScripts = new XElement("CreateScripts");
            CreateScripts.Each(x => createScripts.Add(new XElement("Script", x)));
            var versions = new XElement("Versions");
            Versions.Each(x => versions.Add(x.ToXElement()));

            return new XElement("DatabaseContainer",
                                LatestVersion.ToXAttribute("latestVersion"),
                                MinimumCompatibleServerVersion.ToString().ToXAttribute("minimumCompatibleServerVersion"),
                                VersioningPropertyName.ToXAttribute("versioningPropertyName"),
                                createScripts,
                                versions);
        }
    }
}
