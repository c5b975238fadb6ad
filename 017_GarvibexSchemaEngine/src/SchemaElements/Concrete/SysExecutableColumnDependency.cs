namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using System.Diagnostics.CodeAnalysis;
    using System.Xml.Serialization;
    using Garvibex.SchemaEngine.Comparison;
    using Garvibex.SchemaEngine.Configuration;
    using Garvibex.SchemaEngine.Container;
    using Garvibex.SchemaEngine.Enumerations;
    using Garvibex.SchemaEngine.Properties;
    using Garvibex.SchemaEngine.Generation;
    using GarbeNix.Common.Sql;

    /// <summary>
    /// The class used to store information about an executable column dependency on the database.
    /// </summary>
    [CodeCoverageExclusionComment("Generated code that does not contain logic requiring testing.")]
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysExecutableColumnDependency : SysEntry
    {
        #region "Private Fields"
        private int _referencingID;
        private int _referencedID;
        private int _referencedColumnID;
        #endregion

        #region "Internal Methods"
        internal int GetStorageHashCode()
        {
            return GetStorageHashCode( _referencedID, _referencedColumnID );
        }

        internal static int GetStorageHashCode( int objectId, int columnId )
        {
            return unchecked( ( int ) ( ( ( long ) objectId << 8 ) + ( columnId & 0xFF ) ) ); // 64-bit math for easier storage
        }
        #endregion

        #region "Public Properties - Data"

        /// <summary>
        /// Gets or sets ReferencingID which identifies the object with this dependency
        /// </summary>
        public int ReferencingID
        {
            get
            {
                return _referencingID;
            }
            set
            {
                _referencingID = value;
            }
        }

        /// <summary>
        /// Gets or sets ReferencedID which identifies the referenced object in this dependency
        /// </summary>
        public int ReferencedID
        {
            get
            {
                return _referencedID;
            }
            set
            {
                _referencedID = value;
            }
        }

        /// <summary>
        /// Gets or sets ReferencedColumnID which identifies the referenced column in this dependency
        /// </summary>
        public int ReferencedColumnID
        {
            get
            {
                return _referencedColumnID;
            }
            set
            {
                _referencedColumnID = value;
            }
        }
        #endregion

        #region "Constructors"
        /// <summary>
        /// Initializes a new instance of the SysExecutableColumnDependency class
        /// </summary>
        public SysExecutableColumnDependency()
        {
        }

        /// <summary>
        /// Initializes an instance as a copy of an existing instance of SysExecutableColumnDependency
        /// </summary>
        /// <param name="SourceObject">Source instance for initialization</param>
        public SysExecutableColumnDependency( SysExecutableColumnDependency SourceObject )
        {
            Container = SourceObject.Container;
            _referencingID = SourceObject.ReferencingID;
            _referencedID = SourceObject.ReferencedID;
            _referencedColumnID = SourceObject.ReferencedColumnID;
        }

        private SysExecutableColumnDependency( IDataReader DataReader )
        {
            FromDataReader( DataReader );
        }
        #endregion

        #region "Overrides - Serialization Helpers"
        /// <summary>
        /// Initializes from a data reader
        /// </summary>
        /// <param name="dataReader">Data reader positioned at the beginning of the row to be added to the collection</param>
        /// <returns>True if there was at least one row, otherwise false.</returns>
        public override bool FromDataReader( IDataReader dataReader )
        {
            if( !dataReader.IsDBNull( 0 ) )
                _referencingID = dataReader.GetInt32( 0 );
            if( !dataReader.IsDBNull( 1 ) )
                _referencedID = dataReader.GetInt32( 1 );
            if( !dataReader.IsDBNull( 2 ) )
                _referencedColumnID = dataReader.GetInt32( 2 );
            return !dataReader.Read();
        }
        #endregion

        #region "Public Methods"
        /// <summary>
        /// Compares this instance to an entry to check for equivalence.
        /// </summary>
        /// <param name="entry">Entry to compare</param>
        /// <param name="options">Comparison options</param>
        /// <param name="additionalDifferences">Additional schema-level differences to check for</param>
        /// <param name="differenceFields">On exit, holds a collection of fields that were different if the entries were not considered equal, or null if all comparable fields are considered equal.</param>
        /// <returns>True if the entries are equal, otherwise false</returns>
        public override bool IsEqualTo( SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields )
        {
            List<SchemaDifferenceField> diffFields = null;
            bool equal = true;
            if( ( entry as SysExecutableColumnDependency ) == null )
            {
                differenceFields = null;
                return false;
            }
            differenceFields = diffFields;
            return equal;
        }
        #endregion

        #region "Overrides - Abstract Properties"
        /// <summary>
        /// Gets the collection of objects referenced by this instance
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                return new List<SysEntry>();
            }
        }

        /// <summary>
        /// Gets the parent object.
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        internal override SysEntry ParentObjectInternal
        {
            get
            {
                return null;
            }
        }

        /// <summary>
        /// Gets the object's principal id value
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override int ObjectMajorId
        {
            get
            {
                return _referencingID;
            }
        }

        /// <summary>
        /// Gets the object's principal id value
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override int ObjectMinorId
        {
            get
            {
                return 0;
            }
        }

        /// <summary>
        /// Gets the object's name, if applicable
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override string ObjectName
        {
            get
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Gets the parent object major id.
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override int ParentObjectMajorId
        {
            get
            {
                return 0;
            }
        }

        /// <summary>
        /// Gets the object's schema id, if applicable
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override int ObjectSchemaId
        {
            get
            {
                return 0;
            }
        }

        /// <summary>
        /// Gets the object's principal id value
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override int ObjectPrincipalId
        {
            get
            {
                return 0;
            }
        }

        /// <summary>
        /// Gets the object class
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return DatabaseObjectClass.ColumnDependency;
            }
        }

        /// <summary>
        /// Gets the object subclass
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.ExecutableColumnDependency;
            }
        }

        /// <summary>
        /// Gets the minimum compatibility level needed for this entry.
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2000;
            }
        }

        /// <summary>
        /// Determines if the object is transactable under a particular server version
        /// </summary>
        /// <param name="serverVersion"></param>
        /// <returns>True if the object is transactable (CREATE/ALTER)</returns>
        /// <exception cref="InvalidOperationException">The specified server version is not supported by Garvibex</exception>
        public override bool IsTransactable( DatabaseServerVersion serverVersion )
        {
            return true;
        }

        /// <summary>
        /// Determines if the object is supported by order dependency checking
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override bool RequiresDependencyChecking
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Gets a representative noun for the object
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override string RepresentativeNoun
        {
            get
            {
                return "Executable Column Dependency";
            }
        }

        /// <summary>
        /// Gets a representative plural for the object
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override string RepresentativePlural
        {
            get
            {
                return "Executable Column Dependencies";
            }
        }

        /// <summary>
        /// Gets an icon for the object
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override Image Icon
        {
            get
            {
                return Resources.SysExecutableColumnDependency;
            }
        }

        /// <summary>
        /// Gets a boolean value indicating if the object is comparable against another
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override bool IsComparable
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Gets a boolean value indicating if the object can be owned by another
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override bool HasOwner
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Gets a boolean value indicating if the object is schema-scoped
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override bool IsSchemaScoped
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Generates a script rendering of the object using the supplied server version
        /// </summary>
        /// <param name="generationType">Type of script to generate</param>
        /// <param name="options">Options to apply to the script generation process</param>
        /// <param name="serverVersion">Version of SQL Server for which to get the minimum level</param>
        /// <returns>A ScriptStorage instance containing the entry's script and any warnings encountered while generating the script</returns>
        /// <exception cref="InvalidOperationException">The specified server version is not supported by Garvibex</exception>
        /// <exception cref="NotSupportedException">This entry cannot be scripted</exception>
        /// <exception cref="ArgumentException">An invalid ScriptGenerationType value was specified</exception>
        public override ScriptStorage Script( ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion )
        {
            throw new NotSupportedException();
        }
        #endregion

        #region "Overrides - Interface Implementation"
        /// <summary>
        /// Generate SQL text to determine if the object is present in the database (""DROP IF EXISTS"")
        /// </summary>
        /// <param name="serverVersion">Server version for which to generate</param>
        /// <returns>The SQL text to check for presence</returns>
        /// <exception cref="InvalidOperationException">The specified server version is not supported by Garvibex</exception>
        public override string GetPresenceCheckSql( DatabaseServerVersion serverVersion )
        {
            return string.Empty;
        }

        /// <summary>
        /// Gets the earliest server design version upon which the entry will fit without loss of information.
        /// If no entries in represent this entry in a database dated this far back, the entry will not transact.
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2000;
            }
        }
        #endregion
    }
}
