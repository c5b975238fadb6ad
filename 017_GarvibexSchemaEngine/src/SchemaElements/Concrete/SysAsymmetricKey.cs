using System;
using System.Collections.Generic;
using GarbeNix.Common.Sql;
using System.Text;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Sql.Helper;
using System.Data;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using System.Xml.Serialization;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    [System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysAsymmetricKey : SysEntry
    {
        #region " Members "
        string _name = string.Empty;
        int _principalID;
        int _asymmetricKeyID;
        PrivateKeyEncryptionType _privateKeyEncryptionType;
        byte[] _thumbprint;
        AsymmetricKeyAlgorithm _algorithm;
        int _keyLength;
        byte[] _sid;
        string _stringSid = string.Empty;
        byte[] _publicKey;
        string _attestedBy = string.Empty;
        #endregion
        #region " Constructors "
        /// <summary>
        /// Instantiates a new Asymmetric Key
        /// </summary>
        public SysAsymmetricKey()
            : base()
        {
        }
        /// <summary>
        /// Instantiates a new Asymmetric Key based from an existing instance.
        /// </summary>
        /// <param name="SourceObject"></param>
        public SysAsymmetricKey(SysAsymmetricKey SourceObject)
        {
            this.Container = SourceObject.Container;
            this._name = SourceObject.Name;
            this._principalID = SourceObject.PrincipalID;
            this._asymmetricKeyID = SourceObject.AsymmetricKeyID;
            this._privateKeyEncryptionType = SourceObject.PrivateKeyEncryptionType;
            this._thumbprint = SourceObject.Thumbprint;
            this._algorithm = SourceObject.Algorithm;
            this._keyLength = SourceObject.KeyLength;
            this._sid = SourceObject.Sid;
            this._stringSid = SourceObject.StringSid;
            this._publicKey = SourceObject.PublicKey;
            this._attestedBy = SourceObject.AttestedBy;
        }
        SysAsymmetricKey(IDataReader DataReader)
        {
            this.FromDataReader(DataReader);
        }

        #endregion
        public override bool FromDataReader(IDataReader dataReader)
        {
            if (!dataReader.IsDBNull(0)) _name = dataReader.GetString(0);
            if (!dataReader.IsDBNull(1)) _principalID = dataReader.GetInt32(1);
            if (!dataReader.IsDBNull(2)) _asymmetricKeyID = dataReader.GetInt32(2);
            if (!dataReader.IsDBNull(3)) _privateKeyEncryptionType = (PrivateKeyEncryptionType)dataReader.GetByte(3);
            if (!dataReader.IsDBNull(4)) {
                long len = dataReader.GetBytes(4, 0, null, 0, 0);
                _thumbprint = new byte[len];
                len = dataReader.GetBytes(4, 0, _thumbprint, 0, (int)len);
            }
            if (!dataReader.IsDBNull(5)) _algorithm = (AsymmetricKeyAlgorithm)dataReader.GetByte(5);
            if (!dataReader.IsDBNull(6)) _keyLength = dataReader.GetInt32(6);
            if (!dataReader.IsDBNull(7)) {
                long len = dataReader.GetBytes(7, 0, null, 0, 0);
                _sid = new byte[len];
                len = dataReader.GetBytes(7, 0, _sid, 0, (int)len);
            }
            if (!dataReader.IsDBNull(8)) _stringSid = dataReader.GetString(8);
            if (!dataReader.IsDBNull(9)) {
                long len = dataReader.GetBytes(9, 0, null, 0, 0);
                _publicKey = new byte[len];
                len = dataReader.GetBytes(9, 0, _publicKey, 0, (int)len);
            }
            if (!dataReader.IsDBNull(10)) _attestedBy = dataReader.GetString(10);
            return !dataReader.Read();
        }
        #region Properties

        public string Name
        {
            get
            {
                return this._name;
            }
            set
            {
                this._name = value;
            }
        }
        public int PrincipalID
        {
            get
            {
                return this._principalID;
            }
            set
            {
                this._principalID = value;
            }
        }
        public int AsymmetricKeyID
        {
            get
            {
                return this._asymmetricKeyID;
            }
            set
            {
                this._asymmetricKeyID = value;
            }
        }
        public PrivateKeyEncryptionType PrivateKeyEncryptionType
        {
            get
            {
                return this._privateKeyEncryptionType;
            }
            set
            {
                this._privateKeyEncryptionType = value;
            }
        }
        public byte[] Thumbprint
        {
            get
            {
                return this._thumbprint;
            }
            set
            {
                this._thumbprint = value;
            }
        }
        public AsymmetricKeyAlgorithm Algorithm
        {
            get
            {
                return this._algorithm;
            }
            set
            {
                this._algorithm = value;
            }
        }
        public int KeyLength
        {
            get
            {
                return this._keyLength;
            }
            set
            {
                this._keyLength = value;
            }
        }
        public byte[] Sid
        {
            get
            {
                return this._sid;
            }
            set
            {
                this._sid = value;
            }
        }
        public string StringSid
        {
            get
            {
                return this._stringSid;
            }
            set
            {
                this._stringSid = value;
            }
        }
        public byte[] PublicKey
        {
            get
            {
                return this._publicKey;
            }
            set
            {
                this._publicKey = value;
            }
        }
        public string AttestedBy
        {
            get
            {
                return this._attestedBy;
            }
            set
            {
                this._attestedBy = value;
            }
        }
        #endregion
        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysAsymmetricKey)) { differenceFields = null; return false; }
            SysAsymmetricKey compateTo = entry as SysAsymmetricKey;
            List<SchemaDifferenceField> diffs = null;
            bool retVal = true;
            if (!options.IgnoreObjectPrincipals)
            {
                string myPrincipalID = this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
                string cmpPrincipalID = compateTo.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, compateTo._principalID);
                if (!ComparisonHelper.CompareString(myPrincipalID, cmpPrincipalID, options.UseCaseSensitiveMatching))
                {
                    if (diffs == null) { diffs = new List<SchemaDifferenceField>(); }
                    diffs.Add(new SchemaDifferenceField("PrincipalID", "principal_id", myPrincipalID, cmpPrincipalID, FieldDifferenceType.MainEntry));
                    retVal = false;
                }
            }
            if (this._privateKeyEncryptionType != compateTo._privateKeyEncryptionType)
            {
                if (diffs == null) { diffs = new List<SchemaDifferenceField>(); }
                diffs.Add(new SchemaDifferenceField("PrivateKeyEncryptionType", "private_key_encryption_type", this._privateKeyEncryptionType.ToString(), compateTo._privateKeyEncryptionType.ToString(), FieldDifferenceType.MainEntry));
                retVal = false;
            }
            if (!ComparisonHelper.CompareBytes(this._thumbprint, compateTo._thumbprint))
            {
                if (diffs == null) { diffs = new List<SchemaDifferenceField>(); }
                diffs.Add(new SchemaDifferenceField("Thumbprint", "thumbprint", this._thumbprint.ToString(), compateTo._thumbprint.ToString(), FieldDifferenceType.MainEntry));
                retVal = false;
            }
            if (this._algorithm != compateTo._algorithm)
            {
                if (diffs == null) { diffs = new List<SchemaDifferenceField>(); }
                diffs.Add(new SchemaDifferenceField("Algorithm", "algorithm", this._algorithm.ToString(), compateTo._algorithm.ToString(), FieldDifferenceType.MainEntry));
                retVal = false;
            }
            if (this._keyLength != compateTo._keyLength)
            {
                if (diffs == null) { diffs = new List<SchemaDifferenceField>(); }
                diffs.Add(new SchemaDifferenceField("KeyLength", "key_length", this._keyLength.ToString(), compateTo._keyLength.ToString(), FieldDifferenceType.MainEntry));
                retVal = false;
            }
            if (!ComparisonHelper.CompareBytes(this._sid, compateTo._sid))
            {
                if (diffs == null) { diffs = new List<SchemaDifferenceField>(); }
                diffs.Add(new SchemaDifferenceField("Sid", "sid", this._sid == null ? string.Empty : BitConverter.ToString(this._sid), compateTo._sid == null ? string.Empty : BitConverter.ToString(compateTo._sid), FieldDifferenceType.MainEntry));
                retVal = false;
            }
            if (!ComparisonHelper.CompareString(this._stringSid, compateTo._stringSid, options.UseCaseSensitiveMatching))
            {
                if (diffs == null) { diffs = new List<SchemaDifferenceField>(); }
                diffs.Add(new SchemaDifferenceField("StringSid", "string_sid", this._stringSid, compateTo._stringSid, FieldDifferenceType.MainEntry));
                retVal = false;
            }
            if (!ComparisonHelper.CompareBytes(this._publicKey, compateTo._publicKey))
            {
                if (diffs == null) { diffs = new List<SchemaDifferenceField>(); }
                diffs.Add(new SchemaDifferenceField("PublicKey", "public_key", this._publicKey.ToString(), compateTo._publicKey.ToString(), FieldDifferenceType.MainEntry));
                retVal = false;
            }
            if (!ComparisonHelper.CompareString(this._attestedBy, compateTo._attestedBy, options.UseCaseSensitiveMatching))
            {
                if (diffs == null) { diffs = new List<SchemaDifferenceField>(); }
                diffs.Add(new SchemaDifferenceField("AttestedBy", "attested_by", this._attestedBy, compateTo._attestedBy, FieldDifferenceType.MainEntry));
                retVal = false;
            }

            differenceFields = diffs;
            return retVal;
        }
        /// <summary>
        /// Returns a list of objects that this object references.
        /// Thus, those objects must be present before this object can be successfully added to the database.
        /// </summary>
        /// <value></value>
        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> retVal = new List<SysEntry>();
                SysEntry obj = null;
                obj = this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
                if (obj != null) { retVal.Add(obj); }
                return retVal;
            }
        }
        /// <summary>
        /// Returns the SysEntry Parent Object
        /// </summary>
        /// <value></value>
        [XmlIgnore]
        internal override SysEntry ParentObjectInternal
        {
            get
            {
                return this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
            }
        }
        #region " ISchemaObject Members "
        [XmlIgnore]
        public override int ObjectMajorId { get { return _asymmetricKeyID; } }
        [XmlIgnore]
        public override int ObjectMinorId { get { return 0; } }
        [XmlIgnore]
        public override string ObjectName { get { return _name; } }
        [XmlIgnore]
        public override int ParentObjectMajorId { get { return 0; } }
        [XmlIgnore]
        public override int ObjectSchemaId { get { return 0; } }
        [XmlIgnore]
        public override int ObjectPrincipalId { get { return _principalID; } }
        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass { get { return DatabaseObjectClass.AsymmetricKey; } }
        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass { get { return DatabaseObjectSubClass.AsymmetricKey; } }
        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2005;
            }
        }
        #endregion
        #region " ISchemaObjectDescriptor Members "
        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return true;
        }
        [XmlIgnore]
        public override bool RequiresDependencyChecking
        {
            get
            {
                // Design: Asymmetric keys cannot be altered, only created/dropped, so in that regard
                //         no dependency checking is required.
                return false;
            }
        }
        [XmlIgnore]
        public override string RepresentativeNoun
        {
            get
            {
                return "Asymmetric Key";
            }
        }
        [XmlIgnore]
        public override string RepresentativePlural { get { return "Asymmetric Keys"; } }
        [XmlIgnore]
        public override System.Drawing.Image Icon { get { return Resources.SysAsymmetricKey; } }
        #endregion
        #region " IComparee  Members "
        [XmlIgnore]
        public override bool IsComparable
        {
            get { return _asymmetricKeyID > 255; }
        }
        [XmlIgnore]
        public override bool HasOwner
        {
            get { return true; }
        }
        [XmlIgnore]
        public override bool IsSchemaScoped
        {
            get { return false; }
        }
        #endregion
        #region " Scripting "
        /// <summary>
        /// Scripts the SchemaObject according to the specified parameters
        /// </summary>
        /// <param name="generationType"></param>
        /// <param name="options"></param>
        /// <param name="serverVersion"></param>
        /// <returns></returns>
        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (options == null) { throw new ArgumentException("Options must be a valid GenerationOptions structure", "options"); }
            StringBuilder sb = new StringBuilder(256);
            List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);
            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    sb.Append("DROP ASYMMETRIC KEY ");
                    sb.Append(_name.DelimitSqlIdentifier());
                    break;
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    sb.Append("CREATE ASYMMETRIC KEY ");
                    sb.AppendLine(_name.DelimitSqlIdentifier());
                    // name the authorization owner
                    string ownerPrincipalName = this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
                    if (!string.IsNullOrEmpty(ownerPrincipalName))
                    {
                        sb.Append("AUTHORIZATION ");
                        sb.AppendLine(ownerPrincipalName.DelimitSqlIdentifier());
                    }
                    // algoroithm and encryption
                    if (_algorithm != AsymmetricKeyAlgorithm.None)
                    {
                        sb.Append("WITH ALGORITHM = ");
                        sb.AppendLine(EnumExtensions.GetSql(_algorithm));
                    }
                    if (_privateKeyEncryptionType == PrivateKeyEncryptionType.KeyIsEncryptedByAUserDefinedPassword)
                    {
                        // password strength rules: minimum 7 characters, including alphanumeric and symbols
                        sb.AppendLine("ENCRYPTION BY PASSWORD 'strong_password'");
                    }
                    warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Critical, string.Format(Strings.SysAsymmetricKey_Asymmetric_keys_cannot_be_scripted_accurately_due_to_the_limited_access_to_the_meta_data__Manual_intervention_will_be_required_for_asymmetric_key__0__, ObjectDesriptiveName), this));
                    break;
            }
            return new ScriptStorage(new string[] { sb.ToString() }, warnings, this, serverVersion, generationType);
        }
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            StringBuilder sb = new StringBuilder(128);
            sb.Append("SELECT * FROM [sys].[asymmetric_keys] ");
            sb.Append("WHERE ");
            sb.Append("[name] = '");
            sb.Append(this._name.EscapeSqlQuotes());
            sb.Append("'");
            return sb.ToString();
        }
        #endregion
        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get { return DatabaseServerVersion.SqlServer2005; }
        }
    }
}
