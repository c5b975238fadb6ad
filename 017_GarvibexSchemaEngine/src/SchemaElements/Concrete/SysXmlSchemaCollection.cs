namespace Garvibex.SchemaEngine.SchemaElements.Concrete {
    
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Data;
    using System.Drawing;
    using System.Text;
    using System.Xml;
    using System.Xml.Serialization;
    using GarbeNix.Common.Sql;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
    public sealed class SysXmlSchemaCollection : SysEntry {
        
        private string _name = string.Empty;
        
        private string _definition = string.Empty;
        
        private int _xmlCollectionID = 0;
        
        private int _schemaID = 0;
        
        private int _principalID = 0;
        
        #region Public Properties
        public int XmlCollectionID {
            get {
                return _xmlCollectionID;
            }
            set {
                _xmlCollectionID = value;
            }
        }
        
        public int SchemaID {
            get {
                return _schemaID;
            }
            set {
                _schemaID = value;
            }
        }
        
        public int PrincipalID {
            get {
                return _principalID;
            }
            set {
                _principalID = value;
            }
        }
        
        public string Name {
            get {
                return _name;
            }
            set {
                _name = value;
            }
        }
        
        public string Definition {
            get {
                return _definition;
            }
            set {
                _definition = value;
            }
        }
        #endregion
        
        #region Constructors
        public SysXmlSchemaCollection() : 
                base() {
        }
        
        public SysXmlSchemaCollection(SysXmlSchemaCollection SourceObject) {
            this.Container = SourceObject.Container;
            this._xmlCollectionID = SourceObject.XmlCollectionID;
            this._schemaID = SourceObject.SchemaID;
            this._principalID = SourceObject.PrincipalID;
            this._name = SourceObject.Name;
            this._definition = SourceObject.Definition;
        }
        
        private SysXmlSchemaCollection(IDataReader DataReader) {
            this.FromDataReader(DataReader);
        }
        #endregion
        
        public override bool FromDataReader(System.Data.IDataReader dataReader) {
            if (dataReader.IsDBNull(0) == false) {
                _xmlCollectionID = dataReader.GetInt32(0);
            }
            if (dataReader.IsDBNull(1) == false) {
                _schemaID = dataReader.GetInt32(1);
            }
            if (dataReader.IsDBNull(2) == false) {
                _principalID = dataReader.GetInt32(2);
            }
            if (dataReader.IsDBNull(3) == false) {
                _name = dataReader.GetString(3);
            }
            if (dataReader.IsDBNull(4) == false) {
                _definition = dataReader.GetString(4);
            }
            return (dataReader.Read() == false);
        }
        
        public override bool IsEqualTo(SysEntry entry, Garvibex.SchemaEngine.Configuration.ComparisonOptions options, System.Collections.Generic.IList<Garvibex.SchemaEngine.Comparison.SchemaDifference> additionalDifferences, out System.Collections.Generic.IList<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> differenceFields) {
            if ((entry is SysXmlSchemaCollection) == false) {
                differenceFields = null;
                return false;
            }
            SysXmlSchemaCollection EntryAsSysXmlSchemaCollection = (entry as SysXmlSchemaCollection);
            List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> diffFields = null;
            bool equalProperties = true;
            string pName;
            string cName;
            // SchemaID
            pName = this.Container.GetClassedObjectName(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Schema, _schemaID);
            cName = EntryAsSysXmlSchemaCollection.Container.GetClassedObjectName(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Schema, EntryAsSysXmlSchemaCollection._schemaID);
            if (Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(pName, cName, options.UseCaseSensitiveMatching) == false) {
                if (diffFields == null) {
                    diffFields = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
                }
                diffFields.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("SchemaID", "schema_id", pName, cName, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                equalProperties = false;
            }
            // PrincipalID
            if (options.IgnoreObjectPrincipals == false) {
                pName = this.Container.GetClassedObjectName(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabasePrincipal, _principalID);
                cName = EntryAsSysXmlSchemaCollection.Container.GetClassedObjectName(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabasePrincipal, EntryAsSysXmlSchemaCollection._principalID);
                if (Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(pName, cName, options.UseCaseSensitiveMatching) == false) {
                    if (diffFields == null) {
                        diffFields = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
                    }
                    diffFields.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("PrincipalID", "principal_id", pName, cName, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                    equalProperties = false;
                }
            }
            // Name
            if (Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(_name, EntryAsSysXmlSchemaCollection._name, options.UseCaseSensitiveMatching) == false) {
                if (diffFields == null) {
                    diffFields = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
                }
                diffFields.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("Name", "name", _name, EntryAsSysXmlSchemaCollection._name, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                equalProperties = false;
            }
            // Definition
            if (Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareText(_definition, EntryAsSysXmlSchemaCollection._definition, options, false, this, EntryAsSysXmlSchemaCollection)) {
                if (diffFields == null) {
                    diffFields = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
                }
                diffFields.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("Definition", "definition", _definition, EntryAsSysXmlSchemaCollection._definition, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                equalProperties = false;
            }
            differenceFields = diffFields;
            return equalProperties;
        }
        #region Schema Management Properties
        [System.Xml.Serialization.XmlIgnore()]
        internal override System.Collections.Generic.List<SysEntry> ReferencedObjectsInternal {
            get {
                System.Collections.Generic.List<SysEntry> ReferencedObjects = new System.Collections.Generic.List<SysEntry>();
                SysEntry ReferencedObject;
                ReferencedObject = this.Container.GetClassedObject(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Schema, _schemaID);
                if (ReferencedObject != null) {
                    ReferencedObjects.Add(ReferencedObject);
                }
                ReferencedObject = this.Container.GetClassedObject(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabasePrincipal, _principalID);
                if (ReferencedObject != null) {
                    ReferencedObjects.Add(ReferencedObject);
                }
                return ReferencedObjects;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        internal override SysEntry ParentObjectInternal {
            get {
                return null;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override int ObjectMajorId {
            get {
                return _xmlCollectionID;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override int ObjectMinorId {
            get {
                return 0;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override string ObjectName {
            get {
                return _name;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override int ParentObjectMajorId {
            get {
                return 0;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override int ObjectSchemaId {
            get {
                return _schemaID;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override int ObjectPrincipalId {
            get {
                return _principalID;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass ObjectClass {
            get {
                return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.XmlSchemaCollection;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override Garvibex.SchemaEngine.Enumerations.DatabaseObjectSubClass ObjectSubClass {
            get {
                return Garvibex.SchemaEngine.Enumerations.DatabaseObjectSubClass.XmlSchemaCollection;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion MinimumCompatibilityLevel {
            get {
                return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2005;
            }
        }
        
        public override bool IsTransactable(Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion) {
            return true;
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override bool RequiresDependencyChecking {
            get {
                return true;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override string RepresentativeNoun {
            get {
                return "XML Schema Collection";
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override string RepresentativePlural {
            get {
                return "XML Schema Collections";
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override System.Drawing.Image Icon {
            get {
                return Garvibex.SchemaEngine.Properties.Resources.SysXMLSchemaCollection;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override bool IsComparable {
            get {
                return true;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override bool HasOwner {
            get {
                return true;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override bool IsSchemaScoped {
            get {
                return true;
            }
        }

        public override Garvibex.SchemaEngine.Generation.ScriptStorage Script(Garvibex.SchemaEngine.Enumerations.ScriptGenerationType generationType, Garvibex.SchemaEngine.Configuration.GenerationOptions options, Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion) {
            if ((options == null)) {
                throw new System.ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }
            StringBuilder ScriptBuilder = new StringBuilder(256);
            List<Garvibex.SchemaEngine.Generation.ScriptGenerationWarning> ScriptWarnings = new List<Garvibex.SchemaEngine.Generation.ScriptGenerationWarning>(0);
            
            switch (generationType) {
                case Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.Drop:
                case Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.DropPostCreate:
                    ScriptBuilder.Append("DROP XML SCHEMA COLLECTION ");
                    ScriptBuilder.Append(ObjectSchemaName.DelimitSqlIdentifier());
                    ScriptBuilder.Append(".");
                    ScriptBuilder.Append(_name.DelimitSqlIdentifier());
                    break;
                    
                case Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.Create:
                case Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.CreatePostRestore:
                    ScriptBuilder.Append("CREATE XML SCHEMA COLLECTION ");
                    ScriptBuilder.Append(ObjectSchemaName.DelimitSqlIdentifier());
                    ScriptBuilder.Append(".");
                    ScriptBuilder.AppendLine(_name.DelimitSqlIdentifier());
                    ScriptBuilder.AppendLine("AS");
                    ScriptBuilder.Append("N\'");
                    ScriptBuilder.Append(Definition.EscapeSqlQuotes());
                    ScriptBuilder.Append("\'");
                    break;
            }
            return new Garvibex.SchemaEngine.Generation.ScriptStorage(new string[] {
                        ScriptBuilder.ToString()}, ScriptWarnings, this, serverVersion, generationType);
        }
        
        public override string GetPresenceCheckSql(Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion) {
            StringBuilder Script = new StringBuilder(128);
            Script.Append("SELECT * FROM [sys].[xml_schema_collections] ");
            Script.Append("WHERE ");
            Script.Append("[name] = \'");
            Script.Append(_name.EscapeSqlQuotes());
            Script.Append("\'");
            SysEntry schemaElem = this.Container.GetClassedObject(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Schema, _schemaID);
            if ((schemaElem != null)) {
                Script.Append(" AND [schema_id] = SCHEMA_ID(\'");
                Script.Append(schemaElem.ObjectName.EscapeSqlQuotes());
                Script.Append("\')");
            }
            return Script.ToString();
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion CompatibilityLevel {
            get {
                return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2005;
            }
        }
        #endregion
    }
}
