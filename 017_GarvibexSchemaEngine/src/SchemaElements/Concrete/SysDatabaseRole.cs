namespace Garvibex.SchemaEngine.SchemaElements.Concrete {
    using System;
    using System.Data;
    using System.Drawing;
    using System.Text;
    using System.ComponentModel;
    using System.Collections;
    using System.Collections.Generic;
    using System.Xml.Serialization;
    using GarbeNix.Common.Sql;
    using Garvibex.SchemaEngine.Configuration;
    using Garvibex.SchemaEngine.Enumerations;
    using Garvibex.SchemaEngine.Enumerations.SchemaElements;
    using Garvibex.SchemaEngine.Properties;
    using Garvibex.SchemaEngine.Comparison;
    using Garvibex.SchemaEngine.Generation;

    /// <summary>
    /// Represents an object in the DatabaseRole SchemaElement.
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysDatabaseRole : SysDatabasePrincipal {
        /// <summary>
        /// Storage location for the Name property
        /// </summary>
        private string _name = string.Empty;
        /// <summary>
        /// Storage location of the PrincipalId property
        /// </summary>
        private int _principalID;
        /// <summary>
        /// Storage location for the OwningPrincipalID property
        /// </summary>
        private int _owningPrincipalID;

        /// <summary>
        /// Name of this DatabaseRole
        /// </summary>
        public override string Name {
            get {
                return _name;
            }
            set {
                _name = value;
            }
        }

        /// <summary>
        /// PrincipalID of this DatabasePrincipal
        /// </summary>
        public override Int32 PrincipalId {
            get {
                return _principalID;
            }
            set {
                _principalID = value;
            }
        }

        /// <summary>
        /// PrincipalId of the principal that owns this DatabaseRole
        /// </summary>
        public Int32 OwningPrincipalID {
            get {
                return _owningPrincipalID;
            }
            set {
                _owningPrincipalID = value;
            }
        }

        #region Constructors
        /// <summary>
        /// Create a default SysDatabaseRole object
        /// </summary>
        public SysDatabaseRole() {}

        /// <summary>
        /// Performs a deep copy of another object in the SysDatabaseRole SchemaElement
        /// </summary>
        public SysDatabaseRole(SysDatabaseRole SourceObject) {
            //Copy the applicable properties
            this.Container = SourceObject.Container;
            this._name = SourceObject.Name;
            this._principalID = SourceObject.PrincipalId;
            this._owningPrincipalID = SourceObject.OwningPrincipalID;
        }

        /// <summary>
        /// Creates a new SysDatabaseRole object from an IDataReader. This constructor is private and 
        /// meant for internal use only. To create a SysDatabaseRole, use the TreeEntryFactory.
        /// </summary>
        private SysDatabaseRole(System.Data.IDataReader DataReader) {
            FromDataReader(DataReader);
        }
        #endregion

        /// <summary>
        /// Loads the properties of this SysDatabaseRole from the given IDataReader
        /// </summary>
        public override bool FromDataReader(IDataReader dataReader) {
            if (!dataReader.IsDBNull(0)) { _name = dataReader.GetString(0); }
            if (!dataReader.IsDBNull(1)) { _principalID = dataReader.GetInt32(1); }
            if (!dataReader.IsDBNull(2)) { _owningPrincipalID = dataReader.GetInt32(2); }
            
            return (!dataReader.Read());
        }
 
        /// <summary>
        /// Determines whether the given SchemaElement is equal to this SchemaElement, 
        /// optionally providing a list of fields that are different from this entry
        /// to the given entry object.
        /// </summary>
        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields) {
            // make sure the given entry is the correct schema entry type,
            // in order to compare its properties
            if (!(entry is SysDatabaseRole)) {
                differenceFields = null;
                // we cannot compare these objects so assume they are different
                return false;
            }

            // cast the entry to the right type
            SysDatabaseRole OtherEntry = entry as SysDatabaseRole;

            List<SchemaDifferenceField> fields = null;
            bool result = true;

            // compare the simple properties of this schema element
            // using explicitly declared logic for each property
            if (this._owningPrincipalID != OtherEntry._owningPrincipalID) {
                if(fields == null){fields = new List<SchemaDifferenceField>();}
                fields.Add(new SchemaDifferenceField("OwningPrincipalID", "owning_principal_id", this._owningPrincipalID.ToString(), OtherEntry._owningPrincipalID.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                result = false;
            }

            // assign the different fields to the out argument
            differenceFields = fields;
            return result;
        }
        
        #region Helper Properties
        /// <summary>
        /// The Schema Entries referenced by this object or null
        /// </summary>
        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal {
            get {
                List<SysEntry> list = new List<SysEntry>();
                
                // attempt to add the database principal object that owns us
                SysEntry principal = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _owningPrincipalID);
                if(principal != null) {
                    list.Add(principal);
                }
                
                return list;
            }
        }
        
        /// <summary>
        /// The parent object of this sysentry or null if none
        /// </summary>
        [XmlIgnore]
        internal override SysEntry ParentObjectInternal {
            get {
                return null;
            }
        }
        #endregion

        #region Intrinsic Properties
        /// <summary>
        /// The ObjectMajorId of this Schema Entry or 0 if none
        /// </summary>
        [XmlIgnore]
        public override Int32 ObjectMajorId {
            get {
                return _principalID;
            }
        }
        
        /// <summary>
        /// The ObjectMinorId of this Schema Entry or 0 if none
        /// </summary>
        [XmlIgnore]
        public override Int32 ObjectMinorId {
            get {
                return 0;
            }
        }
        
        /// <summary>
        /// The ObjectName of this Schema Entry or empty string if none
        /// </summary>
        [XmlIgnore]
        public override String ObjectName {
            get {
                return _name;
            }
        }
        
        /// <summary>
        /// The ParentObjectMajorId of this Schema Entry or 0 if none
        /// </summary>
        [XmlIgnore]
        public override Int32 ParentObjectMajorId {
            get {
                return 0;
            }
        }
        
        /// <summary>
        /// Object Id of schema this object participants in or zero
        /// </summary>
        [XmlIgnore]
        public override Int32 ObjectSchemaId {
            get { 
                return 0; 
            }
        }
        
        /// <summary>
        /// Object Id of principal this object participates in or zero
        /// </summary>
        [XmlIgnore]
        public override Int32 ObjectPrincipalId {
            get { 
                return 0; 
            }
        }
        
        /// <summary>
        /// ObjectClass of this Schema Entry
        /// </summary>
        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass {
            get {
                return DatabaseObjectClass.DatabasePrincipal;
            }
        }
        
        /// <summary>
        /// ObjectSubClass of this Schema Entry
        /// </summary>
        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass {
            get {
                return DatabaseObjectSubClass.DatabaseRole;
            }
        }
        
        /// <summary>
        /// Minimum server compatibility version for this object
        /// </summary>
        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel {
            get {
                return DatabaseServerVersion.SqlServer2000;
            }
        }
        
        /// <summary>
        /// Determines whether this object can participate in DML transactions on a given server version
        /// </summary>
        public override Boolean IsTransactable(DatabaseServerVersion serverVersion) {
            return true;
        }
        #endregion

        #region Display Properties
        /// <summary>
        /// Whether this entry requires parent/children dependency checking when deleting
        /// </summary>
        [XmlIgnore]
        public override bool RequiresDependencyChecking {
            get { 
                return false; 
            }
        }
        
        /// <summary>
        /// The print friendly name for a single instance of this object type
        /// </summary>
        [XmlIgnore]
        public override string RepresentativeNoun {
            get { 
                return "Database Role"; 
            }
        }
        
        /// <summary>
        /// The print friendly name for multiple instances of this object type
        /// </summary>
        [XmlIgnore]
        public override string RepresentativePlural {
            get { 
                return "Database Roles"; 
            }
        }
        
        /// <summary>
        /// The 16x16 display icon of this schema element
        /// </summary>
        [XmlIgnore]
        public override Image Icon {
            get {
                return Resources.SysDatabaseRole;
            }
        }
        
        /// <summary>
        /// Whether this element can be compared against other instances of the same element
        /// </summary>
        [XmlIgnore]
        public override bool IsComparable {
            get { 
                return !ComparisonHelper.IsBuiltInPrincipalOrSchemaName(_name);
            }
        }
        
        /// <summary>
        /// Whether this element has owner data that can be retrieved by calling GetOwnerSql()
        /// </summary>
        [XmlIgnore]
        public override bool HasOwner {
            get {
                return true;
            }
        }
        
        /// <summary>
        /// Whether this element participiates in schema containment
        /// </summary>
        [XmlIgnore]
        public override Boolean IsSchemaScoped {
            get {
                return false;
            }
        }
        #endregion

        /// <summary>
        /// Generates the script for this SchemaElement for the given GenerationType
        /// </summary>
        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion) {
            if (options == null) {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }

            StringBuilder sb = new StringBuilder(256);
            List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);

            switch (generationType) {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    #region Drop
                    {
                        if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2005)) {
                            // Drop Role
                            sb.Append("DROP ROLE ");
                            sb.Append(_name.DelimitSqlIdentifier());
                            sb.Append(";");
                        } else {
                            // Drop Role
                            sb.Append("sp_droprole '");
                            sb.Append(_name.EscapeSqlQuotes());
                            sb.Append("';");
                        } // end if

                    } //end code block
                    break;
                    #endregion
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    #region Create or Create Without Extended Properties
                    {
                        if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2005)) {
                            // Add Role
                            sb.Append("CREATE ROLE ");
                            sb.AppendLine(_name.DelimitSqlIdentifier());
                            
                            // Add Role Owner (authorization)
                            string owningPrincipalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, this._owningPrincipalID);
                            if(!string.IsNullOrEmpty(owningPrincipalName)) {
                                sb.Append("AUTHORIZATION ");
                                sb.Append(owningPrincipalName.DelimitSqlIdentifier());
                            }
                            
                            sb.Append(";");
                        } else {
                            // Add Role
                            sb.Append("sp_addrole '");
                            sb.Append(_name.EscapeSqlQuotes());
                            sb.Append("';");
                        } // end if

                    } //end code block
                    break;
                    #endregion
            }

            // return the storage engine
            return new ScriptStorage(new string[] {sb.ToString()}, warnings, this as SysEntry, serverVersion, generationType);
        }
        
        /// <summary>
        /// Gets the SQL necessary to test the presence of this entry in a target database
        /// </summary>
        public override String GetPresenceCheckSql(DatabaseServerVersion serverVersion) {
            StringBuilder sb = new StringBuilder(128);
            
            if(serverVersion == DatabaseServerVersion.SqlServer2000) {
                sb.Append("SELECT * FROM [sysusers] ");
                sb.Append("WHERE ");
                sb.Append("[name] = '");
                sb.Append(_name.EscapeSqlQuotes());
                sb.Append("'");
            } else {
                sb.Append("SELECT * FROM [sys].[database_principals] ");
                sb.Append("WHERE ");
                sb.Append("[name] = '");
                sb.Append(_name.EscapeSqlQuotes());
                sb.Append("'");
            }

            return sb.ToString();
        }

        /// <summary>
        /// The lowest SQL Server platform this object is supported on
        /// </summary>
        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel {
            get {
                return DatabaseServerVersion.SqlServer2000;
            }
        }
    }
    /// <summary>
    /// Represents an object in the DdlTriggerEvent SchemaElement.
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public class SysDDLTriggerEvent : SysSubEntry, System.IComparable {

        /// <summary>
        /// Storage location of the IsValid property
        /// </summary>
        private bool _isValid;
        /// <summary>
        /// Storage location of the EventType property
        /// </summary>
        private Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent _eventType;
        /// <summary>
        /// Storage location for the IsFirst property
        /// </summary>
        private bool _isFirst;
        /// <summary>
        /// Storage location for the IsLast property
        /// </summary>
        private bool _isLast;

        [XmlIgnore]
        public bool IsValid {
            get {
                return _isValid; 
            }
        }

        public DdlTriggerEvent EventType {
            get {
                return _eventType;
            }
            set {
                _eventType = value;
            }
        }
        /// <summary>
        /// Is this the first trigger of this type on this object?
        /// </summary>
        public bool IsFirst {
            get { 
                return _isFirst; 
            }
            set { 
                _isFirst = value; 
            }
        }
        /// <summary>
        /// Is this the last trigger of this type on this object?
        /// </summary>
        public bool IsLast {
            get { 
                return _isLast; 
            }
            set { 
                _isLast = value; 
            }
        }

        #region Constructors

        /// <summary>
        /// Create a default SysDDLTriggerEvent object
        /// </summary>
        public SysDDLTriggerEvent() { }

        /// <summary>
        /// Performs a deep copy of another object in the SysDDLTriggerEvent SchemaElement
        /// </summary>
        public SysDDLTriggerEvent(SysDDLTriggerEvent SourceObject) {
            //Copy the applicable properties
            this._eventType = SourceObject.EventType;
            this._isFirst = SourceObject.IsFirst;
            this._isLast = SourceObject.IsLast;
        }

        /// <summary>
        /// Creates a new SysDDLTriggerEvent object from an IDataReader. This constructor is private and 
        /// meant for internal use only. To create a SysDDLTriggerEvent, use the TreeEntryFactory.
        /// </summary>
        private SysDDLTriggerEvent(System.Data.IDataReader DataReader) {
            FromDataReader(DataReader);
        }
        #endregion

        /// <summary>
        /// Loads the properties of this SysDDLTriggerEvent from the given IDataReader
        /// </summary>
        public override bool FromDataReader(System.Data.IDataReader dataReader) {
            if (!dataReader.IsDBNull(13)) { _eventType = (DdlTriggerEvent)dataReader.GetInt32(13); _isValid = true; }
            if (!dataReader.IsDBNull(14)) { _isFirst = dataReader.GetBoolean(14);_isValid = true; }
            if (!dataReader.IsDBNull(15)) { _isLast = dataReader.GetBoolean(15);_isValid = true; }

            return false;
        }
        public int CompareTo(object obj) {
            if (obj is SysDDLTriggerEvent) {
                SysDDLTriggerEvent temp = (obj as SysDDLTriggerEvent);
                return _eventType.CompareTo(temp._eventType);
            }
            throw new ArgumentException("Cannot compare an object of type SysDDLTriggerEvent with an object of a different type", "obj");
        }

    }

    /// <summary>
    /// Represents an object in the DmlTriggerEvent SchemaElement.
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public class SysDMLTriggerEvent : SysSubEntry, System.IComparable {

        /// <summary>
        /// Storage location of the IsValid property
        /// </summary>
        private bool _isValid;
        /// <summary>
        /// Storage location of the EventType property
        /// </summary>
        private Garvibex.SchemaEngine.Enumerations.SchemaElements.DmlTriggerEvent _eventType;
        /// <summary>
        /// Storage location for the IsFirst property
        /// </summary>
        private System.Boolean _isFirst;
        /// <summary>
        /// Storage location for the IsLast property
        /// </summary>
        private System.Boolean _isLast;

        [XmlIgnore]
        public bool IsValid {
            get { return _isValid; }
        }

        public DmlTriggerEvent EventType {
            get {
                return _eventType;
            }
            set {
                _eventType = value;
            }
        }
        /// <summary>
        /// Is this the first trigger of this type on this object?
        /// </summary>
        public System.Boolean IsFirst {
            get { return _isFirst; }
            set { _isFirst = value; }
        }
        /// <summary>
        /// Is this the last trigger of this type on this object?
        /// </summary>
        public System.Boolean IsLast {
            get { return _isLast; }
            set { _isLast = value; }
        }

        #region Constructors

        /// <summary>
        /// Create a default SysDMLTriggerEvent object
        /// </summary>
        public SysDMLTriggerEvent() { }

        /// <summary>
        /// Performs a deep copy of another object in the SysDMLTriggerEvent SchemaElement
        /// </summary>
        public SysDMLTriggerEvent(SysDMLTriggerEvent SourceObject) {
            //Copy the applicable properties
            this._eventType = SourceObject.EventType;
            this._isFirst = SourceObject.IsFirst;
            this._isLast = SourceObject.IsLast;
        }

        /// <summary>
        /// Creates a new SysDMLTriggerEvent object from an IDataReader. This constructor is private and 
        /// meant for internal use only. To create a SysDMLTriggerEvent, use the TreeEntryFactory.
        /// </summary>
        private SysDMLTriggerEvent(System.Data.IDataReader DataReader) {
            FromDataReader(DataReader);
        }
        #endregion

        /// <summary>
        /// Loads the properties of this SysDMLTriggerEvent from the given IDataReader
        /// </summary>
        public override bool FromDataReader(System.Data.IDataReader dataReader) {
            if (!dataReader.IsDBNull(15)) { _eventType = (DmlTriggerEvent)dataReader.GetInt32(15); _isValid = true; }
            if (!dataReader.IsDBNull(16)) { _isFirst = dataReader.GetBoolean(16); _isValid = true; }
            if (!dataReader.IsDBNull(17)) { _isLast = dataReader.GetBoolean(17); _isValid = true; }

            return false;
        }
        public int CompareTo(object obj) {
            if (obj is SysDMLTriggerEvent) {
                SysDMLTriggerEvent temp = (obj as SysDMLTriggerEvent);
                return _eventType.CompareTo(temp._eventType);
            }
            throw new ArgumentException("Cannot compare an object of type SysDMLTriggerEvent with an object of a different type", "obj");
        }

    }
}
