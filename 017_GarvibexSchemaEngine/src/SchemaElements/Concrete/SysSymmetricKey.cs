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
    using GarbeNix.Common.Sql.Helper;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
    public sealed class SysSymmetricKey : SysEntry {
        
        private string _name = string.Empty;
        
        private int _principalID = 0;
        
        private int _symmetricKeyID = 0;
        
        private int _keyLength = 0;
        
        private Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm _keyAlgorithm;
        
        private System.Guid _keyGuid = Guid.Empty;
        
        #region Public Properties
        public string Name {
            get {
                return _name;
            }
            set {
                _name = value;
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
        
        public int SymmetricKeyID {
            get {
                return _symmetricKeyID;
            }
            set {
                _symmetricKeyID = value;
            }
        }
        
        public int KeyLength {
            get {
                return _keyLength;
            }
            set {
                _keyLength = value;
            }
        }
        
        public Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm KeyAlgorithm {
            get {
                return _keyAlgorithm;
            }
            set {
                _keyAlgorithm = value;
            }
        }
        
        public System.Guid KeyGuid {
            get {
                return _keyGuid;
            }
            set {
                _keyGuid = value;
            }
        }
        #endregion
        
        #region Constructors
        public SysSymmetricKey() : 
                base() {
        }
        
        public SysSymmetricKey(SysSymmetricKey SourceObject) {
            this.Container = SourceObject.Container;
            this._name = SourceObject.Name;
            this._principalID = SourceObject.PrincipalID;
            this._symmetricKeyID = SourceObject.SymmetricKeyID;
            this._keyLength = SourceObject.KeyLength;
            this._keyAlgorithm = SourceObject.KeyAlgorithm;
            this._keyGuid = SourceObject.KeyGuid;
        }
        
        private SysSymmetricKey(IDataReader DataReader) {
            this.FromDataReader(DataReader);
        }
        #endregion
        
        public override bool FromDataReader(System.Data.IDataReader dataReader) {
            if (dataReader.IsDBNull(0) == false) {
                _name = dataReader.GetString(0);
            }
            if (dataReader.IsDBNull(1) == false) {
                _principalID = dataReader.GetInt32(1);
            }
            if (dataReader.IsDBNull(2) == false) {
                _symmetricKeyID = dataReader.GetInt32(2);
            }
            if (dataReader.IsDBNull(3) == false) {
                _keyLength = dataReader.GetInt32(3);
            }
            if (dataReader.IsDBNull(4) == false) {
                _keyAlgorithm = ((Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm)(dataReader.GetByte(4)));
            }
            if (dataReader.IsDBNull(5) == false) {
                _keyGuid = dataReader.GetGuid(5);
            }
            return (dataReader.Read() == false);
        }
        
        public override bool IsEqualTo(SysEntry entry, Garvibex.SchemaEngine.Configuration.ComparisonOptions options, System.Collections.Generic.IList<Garvibex.SchemaEngine.Comparison.SchemaDifference> additionalDifferences, out System.Collections.Generic.IList<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> differenceFields) {
            if ((entry is SysSymmetricKey) == false) {
                differenceFields = null;
                return false;
            }
            SysSymmetricKey EntryAsSysSymmetricKey = (entry as SysSymmetricKey);
            List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> diffFields = null;
            bool equalProperties = true;
            string pName;
            string cName;
            // PrincipalID
            if (options.IgnoreObjectPrincipals == false) {
                pName = this.Container.GetClassedObjectName(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabasePrincipal, _principalID);
                cName = EntryAsSysSymmetricKey.Container.GetClassedObjectName(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabasePrincipal, EntryAsSysSymmetricKey._principalID);
                if (Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(pName, cName, options.UseCaseSensitiveMatching) == false) {
                    if (diffFields == null) {
                        diffFields = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
                    }
                    diffFields.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("PrincipalID", "principal_id", pName, cName, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                    equalProperties = false;
                }
            }
            // KeyLength
            if (_keyLength != EntryAsSysSymmetricKey._keyLength) {
                if (diffFields == null) {
                    diffFields = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
                }
                diffFields.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("KeyLength", "key_length", _keyLength.ToString(), EntryAsSysSymmetricKey._keyLength.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                equalProperties = false;
            }
            // KeyAlgorithm
            if (_keyAlgorithm != EntryAsSysSymmetricKey._keyAlgorithm) {
                if (diffFields == null) {
                    diffFields = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
                }
                diffFields.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("KeyAlgorithm", "key_algorithm", _keyAlgorithm.ToString(), EntryAsSysSymmetricKey._keyAlgorithm.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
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
                return this.Container.GetClassedObject(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabasePrincipal, _principalID);
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override int ObjectMajorId {
            get {
                return _symmetricKeyID;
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
                if ((String.Equals(_name, "##MS_DatabaseMasterKey##", StringComparison.OrdinalIgnoreCase) == true)) {
                    return "Database Master Key";
                }
                else {
                    return _name;
                }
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
                return 0;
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
                return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.SymmetricKey;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override Garvibex.SchemaEngine.Enumerations.DatabaseObjectSubClass ObjectSubClass {
            get {
                return Garvibex.SchemaEngine.Enumerations.DatabaseObjectSubClass.SymmetricKey;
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
                return false;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override string RepresentativeNoun {
            get {
                return "Symmetric Key";
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override string RepresentativePlural {
            get {
                return "Symmetric Keys";
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override System.Drawing.Image Icon {
            get {
                return Garvibex.SchemaEngine.Properties.Resources.SysSymmetricKey;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override bool IsComparable {
            get {
                return ((_symmetricKeyID > 255) || (String.Equals(_name, "##MS_DatabaseMasterKey##", StringComparison.OrdinalIgnoreCase) == true));
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override bool HasOwner {
            get {
                return (String.Equals(_name, "##MS_DatabaseMasterKey##", StringComparison.OrdinalIgnoreCase) == false);
            }
        }
        
        [System.Xml.Serialization.XmlIgnore()]
        public override bool IsSchemaScoped {
            get {
                return false;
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
                    if ((String.Equals(_name, "##MS_DatabaseMasterKey##", StringComparison.OrdinalIgnoreCase) == true)) {
                        ScriptBuilder.Append("DROP MASTER KEY");
                    }
                    else {
                        ScriptBuilder.Append("DROP SYMMETRIC KEY ");
                        ScriptBuilder.Append(_name.DelimitSqlIdentifier());
                    }
                    break;
                    
                case Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.Create:
                case Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.CreatePostRestore:
                    if ((String.Equals(_name, "##MS_DatabaseMasterKey##", StringComparison.OrdinalIgnoreCase) == true)) {
                        ScriptBuilder.Append("CREATE MASTER KEY ENCRYPTION BY PASSWORD = \'strong_password\';");
                        ScriptWarnings.Add(new Garvibex.SchemaEngine.Generation.ScriptGenerationWarning(Garvibex.SchemaEngine.Enumerations.ScriptGenerationWarningLevel.Critical, String.Format(System.Globalization.CultureInfo.CurrentCulture, Garvibex.SchemaEngine.Properties.Strings.SysSymmetricKey_Script_Master_keys_cannot_be_scripted_accurately_due_to_the_limited_access_to_the_meta_data__Manual_intervention_will_be_required_for_database_master_key_), this));
                    }
                    else {
                        ScriptBuilder.Append("CREATE SYMMETRIC KEY ");
                        ScriptBuilder.AppendLine(_name.DelimitSqlIdentifier());
                        string ownerName = this.Container.GetClassedObjectName(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabasePrincipal, _principalID);
                        if ((String.IsNullOrEmpty(ownerName) == false)) {
                            ScriptBuilder.Append("AUTHORIZATION ");
                            ScriptBuilder.AppendLine(ownerName.DelimitSqlIdentifier());
                        }
                        if ((_keyAlgorithm != Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm.None)) {
                            if ((_keyAlgorithm == Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm.EkmKey)) {
                                ScriptBuilder.AppendLine("FROM PROVIDER EKM_Provider");
                                ScriptBuilder.AppendLine("WITH PROVIDER_KEY_NAME = \'EKM_Provider_Key_Name\'");
                            }
                            else {
                                ScriptBuilder.Append("WITH ALGORITHM = ");
                                ScriptBuilder.AppendLine(((Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm)(_keyAlgorithm)).GetSql());
                            }
                        }
                        ScriptBuilder.AppendLine("ENCRYPTION BY PASSWORD = \'strong_password\'");
                        ScriptWarnings.Add(new Garvibex.SchemaEngine.Generation.ScriptGenerationWarning(Garvibex.SchemaEngine.Enumerations.ScriptGenerationWarningLevel.Critical, String.Format(System.Globalization.CultureInfo.CurrentCulture, Garvibex.SchemaEngine.Properties.Strings.SysSymmetricKey_Symmetric_keys_cannot_be_scripted_accurately_due_to_the_limited_access_to_the_meta_data__Manual_intervention_will_be_required_for_symmetric_key__0__, ObjectDesriptiveName), this));
                    }
                    
                    break;
            }
            return new Garvibex.SchemaEngine.Generation.ScriptStorage(new string[] {
                        ScriptBuilder.ToString()}, ScriptWarnings, this, serverVersion, generationType);
        }
        
        public override string GetPresenceCheckSql(Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion) {
            StringBuilder Script = new StringBuilder(128);
            Script.Append("SELECT * FROM [sys].[symmetric_keys] ");
            Script.Append("WHERE ");
            Script.Append("[name] = \'");
            Script.Append(_name.EscapeSqlQuotes());
            Script.Append("\'");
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
