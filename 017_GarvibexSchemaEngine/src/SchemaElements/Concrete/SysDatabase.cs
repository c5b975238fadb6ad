/*
 * Stands in for a database that is named in a cross-database dependency. It carries only a name,
 * which it reports as ObjectName. It cannot be loaded from a reader, compared or scripted, since
 * those calls throw NotSupportedException. In dependency resolution it maps to the container's
 * database entry no matter what name it holds.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;
using Garvibex.SchemaEngine.Container;
using System.Xml.Serialization;


namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    /// <summary>
    /// Used to handle database-namespace members in cross-database dependencies
    /// </summary>
    [Serializable]
    public class SysDatabase : SysEntry, IServerScopeEntry
    {
        /// <summary>
        /// Starts empty rather than null, so an instance made with the parameterless constructor
        /// still returns a non-null ObjectName.
        /// </summary>
        private String _name = String.Empty;

        public SysDatabase()
        {
        }

        /// <summary>
        /// The name is stored exactly as given, with no check for null or empty.
        /// </summary>
        public SysDatabase(String databaseName)
        {
            _name = databaseName;
        }

        public String Name { get { return (_name); } set { _name = value; } }

        // 
        // basic methods
        // 
        public override Boolean FromDataReader(IDataReader dataReader)
        {
            // Instances are built from a name and never read from query rows.
            throw (new NotSupportedException());
        }

        public override Boolean IsTransactable(DatabaseServerVersion serverVersion)
        {
            return (true);
        }

        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        { get { return (DatabaseServerVersion.SqlServer2000); } }

        /// <summary>
        /// Always returns an empty string, so this entry supplies no presence check.
        /// </summary>
        public override String GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        { return (String.Empty); }

        /// <summary>
        /// A new empty list on every read, so the entry has no outgoing dependencies.
        /// </summary>
        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        { get { return (new List<SysEntry>(0)); } }

        [XmlIgnore]
        internal override SysEntry ParentObjectInternal
        { get { return (null); } }

        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        { get { return (DatabaseServerVersion.SqlServer2000); } }

        // 
        // comparison methods
        //
        public override Boolean IsEqualTo(
            SysEntry entry,
            ComparisonOptions options,
            IList<SchemaDifference> additionalDifferences,
            out IList<SchemaDifferenceField> differenceFields
        )
        {
            // Throws even though IsComparable returns true, so the comparison path must not call
            // this method for databases.
            throw (new NotSupportedException());
        }

        /// <summary>
        /// Every instance reports major id 0, which is the key that GetObjectByEquivalentInternal
        /// looks up.
        /// </summary>
        [XmlIgnore]
        public override Int32 ObjectMajorId
        { get { return (0); } }

        [XmlIgnore]
        public override Int32 ObjectMinorId
        { get { return (0); } }

        /// <summary>
        /// The stored name, which is the only value that tells one instance from another.
        /// </summary>
        [XmlIgnore]
        public override String ObjectName
        { get { return (_name); } }

        [XmlIgnore]
        public override Int32 ParentObjectMajorId
        { get { return (0); } }

        [XmlIgnore]
        public override Int32 ObjectSchemaId
        { get { return (0); } }

        [XmlIgnore]
        public override Int32 ObjectPrincipalId
        { get { return (0); } }

        // 
        // generation methods
        // 
        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            throw (new NotSupportedException());
        }

        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        { get { return (DatabaseObjectClass.Database); } }

        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        { get { return (DatabaseObjectSubClass.Database); } }

        /// <summary>
        /// False here, whereas SysComment returns true.
        /// </summary>
        [XmlIgnore]
        public override Boolean RequiresDependencyChecking 
        { get { return (false); } }

        [XmlIgnore]
        public override String RepresentativeNoun
        { get { return (Strings.SysDatabase_Database); } }

        [XmlIgnore]
        public override String RepresentativePlural
        { get { return (Strings.SysDatabase_Databases); } }

        // 
        // rendering methods
        // 
        [XmlIgnore]
        public override Image Icon
        { get { return (Resources.SysDatabase); } }

        [XmlIgnore]
        public override Boolean IsComparable
        { get { return (true); } }

        /// <summary>
        /// Overriden so that SysDatabases can act as wildcards in dependency resolution
        /// </summary>
        internal override SysEntry GetObjectByEquivalentInternal(SchemaContainer container, ComparisonOptions options)
        {
            // Ignores both the name and the options and asks the container for its object of class
            // Database with major id 0. Every SysDatabase, whatever database it names, therefore
            // resolves to the same container entry.
            return (container.GetClassedObject(DatabaseObjectClass.Database, 0));
        }

        [XmlIgnore]
        public override Boolean IsSchemaScoped
        { get { return (false); } }

        [XmlIgnore]
        public override Boolean HasOwner { get { return (false); } }
    }
}
