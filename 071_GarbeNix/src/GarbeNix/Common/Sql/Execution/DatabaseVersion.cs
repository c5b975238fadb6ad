namespace GarbeNix.Common.Sql.Execution
{
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.Linq;
    using System.Xml.Linq;
    using GarbeNix.Common.Helper;
    using Serialization;

    /// <summary>
    /// Represents the scripts to upgrade from <see cref="Version"/> - 1 to <see cref="Version"/>.
    /// </summary>
    public class DatabaseVersion : IXElementSerializable
    {
        /// <summary>
        /// The list of scripts that need to run to update from <see cref="Version"/> - 1 to the <see cref="Version"/>.
        /// </summary>
        private IEnumerable<string> _upgradeScripts;

        /// <summary>
        /// Initializes a new instance of the <see cref="DatabaseVersion"/> class.
        /// </summary>
        /// <param name="element">The XML representation of a <see cref="DatabaseVersion"/> instance.</param>
        public DatabaseVersion(XElement element)
        {
            // Parsing is shared with FromXElement, so an element without a version attribute or an
            // UpgradeScripts child throws InvalidDataException here as well.
            FromXElement(element);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DatabaseVersion"/> class.
        /// </summary>
        /// <param name="version">The version that the <paramref name="upgradeScripts"/> will upgrade to.</param>
        /// <param name="upgradeScripts">The list of scripts that need to run to get to <paramref name="version"/>.</param>
        public DatabaseVersion(int version, IEnumerable<string> upgradeScripts)
        {
            // The sequence is stored as given, not copied, so a lazily evaluated sequence is
            // enumerated again on each read of UpgradeScripts.
            UpgradeScripts = upgradeScripts;
            Version = version;
        }

        /// <summary>
        /// Gets the scripts to run to upgrade to the current version.
        /// </summary>
        public IEnumerable<string> UpgradeScripts
        {
            get { return _upgradeScripts; }
            private set { _upgradeScripts = value; }
        }

        /// <summary>
        /// Gets the version that this instance represents.
        /// </summary>
        public int Version { get; private set; }

        /// <summary>
        /// Creates this instance of <see cref="DatabaseVersion"/> from an <see cref="XElement"/>.
        /// </summary>
        /// <param name="element">The XML representation of a <see cref="DatabaseVersion"/> instance.</param>
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "DatabaseVersion", Justification = "Spelled correctly.")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "UpgradeScripts", Justification = "Spelled correctly.")]
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new System.ArgumentNullException("element");
            }

            // Version is assigned inside the parser callback, so it is set only when the attribute
            // is found; if it is absent the exception follows and the instance is left unusable.
            bool foundVersion = element.ParseChildAttribute("version", XAttributeParsers.Int32(x => Version = x));
            if (!foundVersion)
            {
                throw new InvalidDataException("DatabaseVersion did not have a version attribute");
            }

            // Only the first UpgradeScripts child is read; any later ones are ignored.
            XElement scriptList = element.Elements("UpgradeScripts").FirstOrDefault();
            if (scriptList == null)
            {
                throw new InvalidDataException("DatabaseVersion did not have a UpgradeScripts element");
            }

            // Every child element counts as a script whatever its name, and ToList takes a
            // snapshot so later changes to the XML do not affect this instance. An empty
            // UpgradeScripts element gives an empty list, not an error.
            UpgradeScripts = scriptList.Elements().Select(x => x.Value).ToList();
        }

        /// <summary>
        /// Creates an <see cref="XElement"/> from an instance of <see cref="DatabaseVersion"/>.
        /// </summary>
        /// <returns>The XML representation of this instance of <see cref="DatabaseVersion"/>.</returns>
        public XElement ToXElement()
        {
            XElement element = new XElement("DatabaseVersion", Version.ToXAttribute("version"));
            XElement scriptList = new XElement("UpgradeScripts");
            // Each script is written as a Script element, which FromXElement reads back because it
            // accepts any child name. A null UpgradeScripts from the second constructor would fail
            // here.
            UpgradeScripts.Each(x => scriptList.Add(new XElement("Script", x)));
            element.Add(scriptList);

            return element;
        }
    }
}
