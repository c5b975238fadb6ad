namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using System.Text;
    using System.Xml.Serialization;
    using Garvibex.SchemaEngine.Attributes;
    using Garvibex.SchemaEngine.Comparison;
    using Garvibex.SchemaEngine.Configuration;
    using Garvibex.SchemaEngine.Container;
    using Garvibex.SchemaEngine.Enumerations;
    using Garvibex.SchemaEngine.Properties;
    using Garvibex.SchemaEngine.Generation;
    using GarbeNix.Common.Sql;

    /// <summary>
    /// The class used to store information about an extended property on the database.
    /// </summary>
    [CodeCoverageExclusionComment("Generated code that does not contain logic requiring testing.")]
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysExtendedProperty : SysAttachableProperty
    {
        #region "Private Fields"
        private string _name = string.Empty;
        private DatabaseObjectClass _class;
        private int _majorID;
        private int _minorID;
        private object _value;
        #endregion

        #region "Public Properties - Information"
        /// <summary>
        /// Gets the name of this property
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override string PropertyName
        {
            get
            {
                return _name;
            }
        }

        /// <summary>
        /// Gets the user-friendly name of the property
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override string PropertyUserName
        {
            get
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Gets the class of object to which the property is attached
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override DatabaseObjectClass PropertyClass
        {
            get
            {
                return _class;
            }
        }

        /// <summary>
        /// Gets the 'descriptive' name of the parent object.  This consists of one or more
        /// part denomination depending on the depth of the parent in its hierarchy.  Conventions
        /// are of the form [class name] X on [parent descriptive name]
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override string ObjectDesriptiveName
        {
            get
            {
                SysEntry parentEntry = ( _minorID > 0 ) ? Container.GetMinorIdObject( _class, _majorID, _minorID ) : Container.GetClassedObject( _class, _majorID );
                string parentName = string.Empty;
                if( parentEntry != null )
                    parentName = parentEntry.ObjectDesriptiveName;
                return string.Format( CultureInfo.CurrentCulture, Strings.SysExtendedProperty_Property__0__on__1_, _name, parentName );
            }
        }
        #endregion

        #region "Comparison Support"
        /// <summary>
        /// Gets the object in the specified container most like this one.
        /// </summary>
        /// <param name="container">Container to examine for an object similar to this one</param>
        /// <param name="options">Comparison options</param>
        /// <returns>The subject object if it exists in the container, otherwise an object of the same type with the matching value, or null if no objects of the same type match.</returns>
        /// <requirements>DATABASE-3983</requirements>
        internal override SysEntry GetObjectByEquivalentInternal( SchemaContainer container, ComparisonOptions options )
        {
            SysEntry parent = ( ( ObjectMinorId > 0 ) ? this.Container.GetMinorIdObject( this.PropertyClass, this.ObjectMajorId, this.ObjectMinorId ) : this.Container.GetClassedObject( this.PropertyClass, this.ObjectMajorId ) ).GetObjectByEquivalent( container, options );
            if( parent == null )
                return null;

            IEnumerable<SysAttachableProperty> properties = container.GetPropertiesForObject( parent );
            string localPropertyName = this.PropertyName;
            string localMinorIdName = this.Container.GetMinorIdObjectName( this.ObjectClass, this.ObjectMajorId, this.ObjectMinorId );
            StringComparison matchingComparison = options.UseCaseSensitiveMatching ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;

            return properties.OfType<SysExtendedProperty>().FirstOrDefault( sap => string.Equals( localMinorIdName, sap.Container.GetMinorIdObjectName( sap.ObjectClass, sap.ObjectMajorId, sap.ObjectMinorId ), matchingComparison ) &&
                                                                      string.Equals( localPropertyName, sap.PropertyName, matchingComparison ) );
        }
        #endregion

        #region "Overrides - Information"
        /// <summary>
        /// Gets a value that indicates how the schema model container deals with generating an ALTER
        /// script for this property instance.
        /// </summary>
        [XmlIgnore()]
        [SchemaModelExclusion]
        public override AlterGenerationSupport SupportsAlter
        {
            get
            {
                return AlterGenerationSupport.Supported;
            }
        }
        #endregion

        #region "Public Properties - Data"

        /// <summary>
        /// Gets or sets Class which references the class of the object
        /// </summary>
        public DatabaseObjectClass Class
        {
            get
            {
                return _class;
            }
            set
            {
                _class = value;
            }
        }

        /// <summary>
        /// Gets or sets MajorID which references the object's major identifier
        /// </summary>
        public int MajorID
        {
            get
            {
                return _majorID;
            }
            set
            {
                _majorID = value;
            }
        }

        /// <summary>
        /// Gets or sets MinorID which references the object's minor identifier if supported
        /// </summary>
        public int MinorID
        {
            get
            {
                return _minorID;
            }
            set
            {
                _minorID = value;
            }
        }

        /// <summary>
        /// Gets or sets Name which references the name of the extended property
        /// </summary>
        public string Name
        {
            get
            {
                return _name;
            }
            set
            {
                _name = value;
            }
        }

        /// <summary>
        /// Gets or sets Value which references the value of the extended property
        /// </summary>
        public object Value
        {
            get
            {
                return _value;
            }
            set
            {
                _value = value;
            }
        }
        #endregion

        #region "Constructors"
        /// <summary>
        /// Initializes a new instance of the SysExtendedProperty class
        /// </summary>
        public SysExtendedProperty()
        {
        }

        /// <summary>
        /// Initializes an instance as a copy of an existing instance of SysExtendedProperty
        /// </summary>
        /// <param name="SourceObject">Source instance for initialization</param>
        public SysExtendedProperty( SysExtendedProperty SourceObject )
        {
            Container = SourceObject.Container;
            _class = SourceObject.Class;
            _majorID = SourceObject.MajorID;
            _minorID = SourceObject.MinorID;
            _name = SourceObject.Name;
            _value = SourceObject.Value;
        }

        private SysExtendedProperty( IDataReader DataReader )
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
                _class = ( DatabaseObjectClass ) dataReader.GetByte( 0 );
            if( !dataReader.IsDBNull( 1 ) )
                _majorID = dataReader.GetInt32( 1 );
            if( !dataReader.IsDBNull( 2 ) )
                _minorID = dataReader.GetInt32( 2 );
            if( !dataReader.IsDBNull( 3 ) )
                _name = dataReader.GetString( 3 );
            if( !dataReader.IsDBNull( 4 ) )
                _value = dataReader.GetValue( 4 );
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
            if( !( entry is SysExtendedProperty ) )
            {
                differenceFields = null;
                return false;
            }
            SysExtendedProperty other = entry as SysExtendedProperty;

            List<SchemaDifferenceField> diffFields = null;
            bool equal = true;


            if( !ComparisonHelper.CompareObjectString( this._value, other._value, options.UseCaseSensitiveMatching ) )
            {
                if( diffFields == null )
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add( new SchemaDifferenceField( "Value", "value", Convert.ToString( this._value ), Convert.ToString( other._value ), FieldDifferenceType.MainEntry ) );
                equal = false;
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
                List<SysEntry> returnEntries = new List<SysEntry>();
                SysEntry objectEntry = ( _minorID != 0 ) ? Container.GetMinorIdObject( _class, _majorID, _minorID ) : Container.GetClassedObject( _class, _majorID );
                if( objectEntry != null )
                    returnEntries.Add( objectEntry );
                return returnEntries;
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
                if( _minorID == 0 )
                    return Container.GetClassedObject( _class, _majorID );
                else
                    return Container.GetMinorIdObject( _class, _majorID, _minorID );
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
                return _majorID;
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
                return _minorID;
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
                return _name;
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
                return DatabaseObjectClass.ExtendedProperty;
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
                return DatabaseObjectSubClass.ExtendedProperty;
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
                return "Extended Property";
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
                return "Extended Properties";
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
                return Resources.SysExtendedProperty;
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
                return ParentObject != null && ParentObject.IsComparable;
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
            if( options == null )
                throw new ArgumentException( "Options must be a valid GenerationOptions structure", "options" );
            StringBuilder mainScript = new StringBuilder( 256 );
		    List<ScriptGenerationWarning> scriptWarnings = new List<ScriptGenerationWarning>(0);
            string levelParameters = GetLevelParameters( serverVersion, false );
            switch( generationType )
            {
            case ScriptGenerationType.Drop:
            case ScriptGenerationType.DropPostCreate:
                mainScript.Append( "sp_dropextendedproperty @name = '" );
                mainScript.Append( Name.EscapeSqlQuotes() );
                mainScript.Append( "'" );
                if( !string.IsNullOrEmpty( levelParameters ) )
                {
                    mainScript.Append( ", " );
                    mainScript.Append( levelParameters );
                }
                break;
            case ScriptGenerationType.Create:
            case ScriptGenerationType.CreatePostRestore:
                mainScript.Append( "sp_addextendedproperty @name = '" );
                mainScript.Append( Name.EscapeSqlQuotes() );
                mainScript.Append( "', @value = " );
                mainScript.Append( SqlObjectFormatter.GetFormattedSql( Value, "nvarchar", false ) );
                if( !string.IsNullOrEmpty( levelParameters ) )
                {
                    mainScript.Append( ", " );
                    mainScript.Append( levelParameters );
                }
                break;
            case ScriptGenerationType.Alter:
                mainScript.Append( "sp_updateextendedproperty @name = '" );
                mainScript.Append( Name.EscapeSqlQuotes() );
                mainScript.Append( "', @value = " );
                mainScript.Append( SqlObjectFormatter.GetFormattedSql( Value, "nvarchar", false ) );
                if( !string.IsNullOrEmpty( levelParameters ) )
                {
                    mainScript.Append( ", " );
                    mainScript.Append( levelParameters );
                }
                break;
            }
            return new ScriptStorage( new string[] { mainScript.ToString() }, scriptWarnings, this, serverVersion, generationType );
        }
        #endregion

        #region "Overrides - Interface Implementation"
        /// <summary>
        /// Generate SQL text to determine if the object is present in the database (""DROP IF EXISTS"")
        /// </summary>
        /// <param name="serverVersion">Server version for which to generate</param>
        /// <returns>The SQL text to check for presence</returns>
        /// <exception cref="InvalidOperationException">The specified server version is not supported by Garvibex</exception>
        [SuppressMessage("Microsoft.Globalization", "CA1303:DoNotPassLiteralsAsLocalizedParameters")]
        [Localizable( false )]
        public override string GetPresenceCheckSql( DatabaseServerVersion serverVersion )
        {
            string levels = GetLevelParameters( serverVersion, true );
            levels = levels.Replace( "@level0name = ", string.Empty );
            levels = levels.Replace( "@level1name = ", string.Empty );
            levels = levels.Replace( "@level2name = ", string.Empty );
            levels = levels.Replace( "@level0type = ", string.Empty );
            levels = levels.Replace( "@level1type = ", string.Empty );
            levels = levels.Replace( "@level2type = ", string.Empty );

            return "SELECT * FROM ::fn_listextendedproperty('" + Name.EscapeSqlQuotes() + "', " + levels + ")";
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
                if( _class > DatabaseObjectClass.DatabasePrincipal || _class == DatabaseObjectClass.Assembly || _class == DatabaseObjectClass.Schema )
                    return DatabaseServerVersion.SqlServer2005;
                else
                    return DatabaseServerVersion.SqlServer2000;
            }
        }
        #endregion

        #region "Private Methods"
        private string GetLevelParameters( DatabaseServerVersion serverVersion, bool appendNulls )
        {
            if( serverVersion == DatabaseServerVersion.SqlServer2000 )
                return GetLegacyLevelParameters( appendNulls );
            else
                return GetNewLevelParameters( appendNulls );
        }

        private string GetNewLevelParameters( bool appendNulls )
        {
            return GetNewLevelParameters( ( MinorID > 0 ) ? Container.GetMinorIdObject( _class, _majorID, _minorID ) : Container.GetClassedObject( _class, _majorID ), appendNulls, false );
        }

        /// <summary>
        /// Extracts the appropriate level parameters for an extended property script
        /// matching the server version of the entry's container.
        /// </summary>
        /// <param name="entry">Entry for which to generate the script text</param>
        /// <returns>A sql script fragment representing the object's name and relationsip to its parent</returns>
        public static string GetObjectLevelParameters( SysEntry entry )
        {
            if( !VersionHelper.IsEqualToOrHigherThan( entry.Container.ServerVersion, DatabaseServerVersion.SqlServer2005 ) )
                return GetLegacyLevelParameters( entry, true, false );
            else
                return GetNewLevelParameters( entry, true, false );
        }

        private static string GetNewLevelParameters( SysEntry objectEntry, bool appendNulls, bool limitToTwoParts )
        {
            if( objectEntry != null )
            {
                string level0Type = SchemaEngineEnumHelper.GetLevel0Type( objectEntry.ObjectSubClass );
                string level1Type = SchemaEngineEnumHelper.GetLevel1Type( objectEntry.ObjectSubClass );
                string level2Type = SchemaEngineEnumHelper.GetLevel2Type( objectEntry.ObjectSubClass );
                StringBuilder returnValue = new StringBuilder();

                if( string.IsNullOrEmpty( level1Type ) )
                {
                    if( level0Type.StartsWith( "!" ) ) // special case...not useful
                    {
                        if( appendNulls )
                            return "NULL, NULL, NULL, NULL, NULL, NULL";
                        else
                            return string.Empty;
                    }
                    returnValue.Append( "@level0type = '" );
                    returnValue.Append( level0Type );
                    returnValue.Append( "', @level0name = '" );
                    returnValue.Append( objectEntry.ObjectName.EscapeSqlQuotes() );
                    returnValue.Append( "'" );
                    if( appendNulls )
                        returnValue.Append( ", @level1type = NULL, @level1name = NULL, @level2type = NULL, @level2name = NULL" );
                }
                else if( string.IsNullOrEmpty( level2Type ) )
                {
                    if( level1Type.StartsWith( "!" ) )
                    {
                        SysType sysType = objectEntry as SysType;
                        if( sysType != null )
                        {
                            returnValue.Append( "@level0type = '" );
                            returnValue.Append( level0Type );
                            returnValue.Append( "', @level0name = '" );
                            returnValue.Append( objectEntry.ObjectSchemaName.EscapeSqlQuotes() );
                            returnValue.Append( "', @level1type = '" );
                            returnValue.Append( sysType.IsTableType ? "TABLE_TYPE" : "TYPE" );
                            returnValue.Append( "', @level1name = '" );
                            returnValue.Append( objectEntry.ObjectName.EscapeSqlQuotes() );
                            returnValue.Append( "'" );
                            if( appendNulls )
                                returnValue.Append( ", @level2type = NULL, @level2name = NULL" );
                        }
                        else
                            return string.Empty;
                    }
                    else
                    {
                        returnValue.Append( "@level0type = '" );
                        returnValue.Append( level0Type );
                        returnValue.Append( "', @level0name = '" );
                        returnValue.Append( objectEntry.ObjectSchemaName.EscapeSqlQuotes() );
                        returnValue.Append( "', @level1type = '" );
                        returnValue.Append( level1Type );
                        returnValue.Append( "', @level1name = '" );
                        returnValue.Append( objectEntry.ObjectName.EscapeSqlQuotes() );
                        returnValue.Append( "'" );
                        if( appendNulls )
                            returnValue.Append( ", @level2type = NULL, @level2name = NULL" );
                    }
                }
                else
                {
                    SysEntry parentEntry = objectEntry.ParentObject;

                    // special cases
                    if( objectEntry is SysEventNotification )
                    {
                        SysEventNotification notif = objectEntry as SysEventNotification;
                        if( notif.ParentClass == Enumerations.SchemaElements.EventNotificationClass.Database )
                        {
                            returnValue.Append( "@level0type = 'EVENT NOTIFICATION', @level0name = '" );
                            returnValue.Append( objectEntry.ObjectName.EscapeSqlQuotes() );
                            returnValue.Append( "'" );
                            if( appendNulls )
                                returnValue.Append( ", @level1type = NULL, @level1name = NULL, @level2type = NULL, @level2name = NULL" );
                        }
                        else
                        {
                            returnValue.Append( GetNewLevelParameters( parentEntry, false, true ) );
                            returnValue.Append( ", @level2type = 'EVENT NOTIFICATION', @level2name = '" );
                            returnValue.Append( objectEntry.ObjectName.EscapeSqlQuotes() );
                            returnValue.Append( "'" );
                        }
                    }
                    else
                    {
                        returnValue.Append( GetNewLevelParameters( parentEntry, false, true ) );
                        if( !limitToTwoParts )
                        {
                            returnValue.Append( ", @level2type = '" );
                            returnValue.Append( level2Type );
                            returnValue.Append( "', @level2name = '" );
                            returnValue.Append( objectEntry.ObjectName.EscapeSqlQuotes() );
                            returnValue.Append( "'" );
                        }
                    }
                }
                return returnValue.ToString();

            }
            else
                return string.Empty;
        }

        private string GetLegacyLevelParameters( bool appendNulls )
        {
            return GetLegacyLevelParameters( ( MinorID > 0 ) ? Container.GetMinorIdObject( _class, _majorID, _minorID ) : Container.GetClassedObject( _class, _majorID ), appendNulls, false );
        }

        /// <summary>
        /// Extracts the appropriate level parameters for a SQL Server 2000 extended property insert
        /// script.
        /// </summary>
        /// <param name="objectEntry">Entry for which to generate the script text</param>
        /// <param name="appendNulls">Indicates if the parameter list should be closed gracefully or not</param>
        /// <param name="limitToTwoParts">Indicates that the list should contain only two parts</param>
        /// <returns>A sql script fragment representing the object's name and relationsip to its parent</returns>
        private static string GetLegacyLevelParameters( SysEntry objectEntry, bool appendNulls, bool limitToTwoParts )
        {
            if( objectEntry != null )
            {
                string level0Type = SchemaEngineEnumHelper.GetLegacyLevel0Type( objectEntry.ObjectSubClass );
                string level1Type = SchemaEngineEnumHelper.GetLegacyLevel1Type( objectEntry.ObjectSubClass );
                string level2Type = SchemaEngineEnumHelper.GetLegacyLevel2Type( objectEntry.ObjectSubClass );
                StringBuilder returnValue = new StringBuilder();
                if( string.IsNullOrEmpty( level1Type ) ) // assume level0 only
                {
                    if( level0Type.StartsWith( "!" ) ) // special case...not useful
                    {
                        if( appendNulls )
                            return "NULL, NULL, NULL, NULL, NULL, NULL";
                        else
                            return string.Empty;
                    }
                    else
                    {
                        returnValue.Append( "@level0type = '" );
                        returnValue.Append( level0Type );
                        returnValue.Append( "', @level0name = '" );
                        returnValue.Append( objectEntry.ObjectName.EscapeSqlQuotes() );
                        returnValue.Append( "'" );
                        if( appendNulls )
                            returnValue.Append( ", @level1type = NULL, @level1name = NULL, @level2type = NULL, @level2name = NULL" );
                    }
                }
                else if( string.IsNullOrEmpty( level2Type ) ) // 2 parts only  for legacy servers
                {
                    returnValue.Append( "@level0type = 'USER', @level0name = '" );
                    returnValue.Append( objectEntry.ObjectSchemaName.EscapeSqlQuotes() );
                    returnValue.Append( "', @level1type = '" );
                    returnValue.Append( level1Type );
                    returnValue.Append( "', @level1name = '" );
                    returnValue.Append( objectEntry.ObjectName.EscapeSqlQuotes() );
                    returnValue.Append( "'" );
                    if( appendNulls )
                        returnValue.Append( ", @level2type = NULL, @level2name = NULL" );
                }
                else // 3 parts standard
                {
                    SysEntry parentEntry = objectEntry.ParentObject;
                    returnValue.Append( GetLegacyLevelParameters( parentEntry, false, true ) );
                    if( !limitToTwoParts )
                    {
                        returnValue.Append( ", @level2type = '" );
                        returnValue.Append( level2Type );
                        returnValue.Append( "', @level2name = '" );
                        returnValue.Append( objectEntry.ObjectName.EscapeSqlQuotes() );
                        returnValue.Append( "'" );
                    }
                }
                return returnValue.ToString();
            }
            else
                return string.Empty;
        }
        #endregion
    }
}
