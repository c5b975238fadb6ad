using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using System.Collections.Generic;
using System.Drawing;
using System.Data;
using System.Linq;
using System;
using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysDatabaseUser : SysDatabasePrincipal
    {
        #region Private Fields

        private int _principalID = 0;
        private string _name = String.Empty;
        private DatabasePrincipalType _type;
        private string _defaultSchemaName = String.Empty;
        private int _defaultSchemaID = 0;
        private bool _isFixedRole = false;
        private string _loginName = String.Empty;
        private string _asymmetricKeyName = String.Empty;
        private string _certificateName = String.Empty;

        #endregion

        #region Public Constructors

        /// <summary>
        /// Creates an empty database user.
        /// </summary>
        public SysDatabaseUser()
        {
        }

        /// <summary>
        /// Replicates an existing database user.
        /// </summary>
        /// <param name="SourceObject">The SysDatabaseUser to be replicated.</param>
        public SysDatabaseUser(SysDatabaseUser SourceObject)
        {
            Container = SourceObject.Container;
            _name = SourceObject.Name;
            _principalID = SourceObject.PrincipalId;
            _type = SourceObject.Type;

            _defaultSchemaName = SourceObject.DefaultSchemaName;
            _defaultSchemaID = SourceObject.DefaultSchemaID;
            _isFixedRole = SourceObject.IsFixedRole;
            _loginName = SourceObject.LoginName;
            _asymmetricKeyName = SourceObject.AsymmetricKeyName;
            _certificateName = SourceObject.CertificateName;
        }

        /// <summary>
        /// Loads a database user from an IDataReader.
        /// </summary>
        /// <param name="DataReader">An IDataReader open and positioned on the table to load.</param>
        private SysDatabaseUser(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        #endregion

        #region Public Overridden Properties

        /// <summary>
        /// The level of support for the ALTER command generation.
        /// </summary>
        [XmlIgnore]
        public override AlterGenerationSupport SupportsAlter
        {
            get { return AlterGenerationSupport.Extended; }
        }

        public override bool CanAlter(IList<Comparison.SchemaDifferenceField> differenceFields, SynchronizationDirection direction, out ScriptGenerationType alternateScriptGenerationType)
        {
            alternateScriptGenerationType = ScriptGenerationType.Alter;
            foreach (Comparison.SchemaDifferenceField field in differenceFields)
            {
                if (field.FieldName == "LoginName")
                {
                    //Using an ALTER statement to change the login tied to a cert or asymmetric key based user
                    //will not work.
                    if (this.Type != DatabasePrincipalType.UserMappedToACertificate && this.Type != DatabasePrincipalType.UserMappedToAnAsymmetricKey)
                    {
                        alternateScriptGenerationType = ScriptGenerationType.ChangeUserLogin;
                    }
                }
                else if (field.FieldName == "DefaultSchemaName")
                {
                    continue;
                }
                else
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// The name of the database principal.
        /// </summary>
        public override string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        /// <summary>
        /// The integral identifier of the database principal.
        /// </summary>
        public override int PrincipalId
        {
            get { return _principalID; }
            set { _principalID = value; }
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// The type of the database user.
        /// </summary>
        public DatabasePrincipalType Type
        {
            get { return _type; }
            set { _type = value; }
        }

        /// <summary>
        /// The name of the default schema associated with this database user.
        /// </summary>
        public string DefaultSchemaName
        {
            get { return _defaultSchemaName; }
            set { _defaultSchemaName = value; }
        }

        /// <summary>
        /// The identifier of the default schema for this database principal.
        /// </summary>
        public int DefaultSchemaID
        {
            get { return _defaultSchemaID; }
            set { _defaultSchemaID = value; }
        }

        /// <summary>
        /// A value indicating whether this database user is a fixed (system) role.
        /// </summary>
        public bool IsFixedRole
        {
            get { return _isFixedRole; }
            set { _isFixedRole = value; }
        }

        /// <summary>
        /// The login name of the database user, if any.
        /// </summary>
        /// <remarks>Not applicable on Microsoft SQL Server 2000 and before.</remarks>
        public string LoginName
        {
            get { return _loginName; }
            set { _loginName = value; }
        }

        /// <summary>
        /// The name of the asymmetric key associated with this database user, if any.
        /// </summary>
        /// <remarks>Not applicable on Microsoft SQL Server 2000 and before.</remarks>
        public string AsymmetricKeyName
        {
            get { return _asymmetricKeyName; }
            set { _asymmetricKeyName = value; }
        }

        /// <summary>
        /// The name of the certificate associated with this database user, if any.
        /// </summary>
        /// <remarks>Not applicable on Microsoft SQL Server 2000 and before.</remarks>
        public string CertificateName
        {
            get { return _certificateName; }
            set { _certificateName = value; }
        }

        #endregion
        
        #region Database-Related Functions

        /// <summary>
        /// Loads a database user from an IDataReader.
        /// </summary>
        /// <param name="dataReader">An IDataReader open and positioned on the database user to load.</param>
        /// <returns>A value indicating whether the data reader has additional records to process.</returns>
        public override bool FromDataReader(IDataReader dataReader)
        {
            // Load values from SQL
            if (!dataReader.IsDBNull(0))
            {
                _name = dataReader.GetString(0);
            }
            if (!dataReader.IsDBNull(1))
            {
                _principalID = dataReader.GetInt32(1);
            }
            if (!dataReader.IsDBNull(2))
            {
                _type = (DatabasePrincipalType)dataReader.GetByte(2);
            }
            if (!dataReader.IsDBNull(3))
            {
                _defaultSchemaName = dataReader.GetString(3);
            }
            if (!dataReader.IsDBNull(4))
            {
                _defaultSchemaID = dataReader.GetInt32(4);
            }
            if (!dataReader.IsDBNull(5))
            {
                _isFixedRole = dataReader.GetBoolean(5);
            }
            if (!dataReader.IsDBNull(6))
            {
                _loginName = dataReader.GetString(6);
            }
            if (!dataReader.IsDBNull(7))
            {
                _asymmetricKeyName = dataReader.GetString(7);
            }
            if (!dataReader.IsDBNull(8))
            {
                _certificateName = dataReader.GetString(8);
            }
            return !dataReader.Read();
        }

        #endregion

        #region Comparison Operations

        public override bool IsEqualTo(SysEntry entry, Configuration.ComparisonOptions options, IList<Comparison.SchemaDifference> additionalDifferences, out IList<Comparison.SchemaDifferenceField> differenceFields)
        {
            if (entry is SysDatabaseUser == false)
            {
                differenceFields = null;
                return false;
            }

            SysDatabaseUser comparedEntry = entry as SysDatabaseUser;
            List<Comparison.SchemaDifferenceField> fields = null;
            bool entriesMatch = true;

            if (!Comparison.ComparisonHelper.CompareString(_name, comparedEntry._name, options.UseCaseSensitiveMatching))
            {
                if (fields == null)
                {
                    fields = new List<Comparison.SchemaDifferenceField>();
                }
                fields.Add(new Comparison.SchemaDifferenceField("Name", "name", _name, comparedEntry._name, Enumerations.FieldDifferenceType.MainEntry));
                entriesMatch = false;
            }

            if (_type != comparedEntry._type)
            {
                if (fields == null)
                {
                    fields = new List<Comparison.SchemaDifferenceField>();
                }
                fields.Add(new Comparison.SchemaDifferenceField("Type", "type", _type.ToString(), comparedEntry._type.ToString(), Enumerations.FieldDifferenceType.MainEntry));
                entriesMatch = false;
            }

            if (!Comparison.ComparisonHelper.CompareString(_defaultSchemaName, comparedEntry._defaultSchemaName, options.UseCaseSensitiveMatching))
            {
                if (fields == null)
                {
                    fields = new List<Comparison.SchemaDifferenceField>();
                }
                fields.Add(new Comparison.SchemaDifferenceField("DefaultSchemaName", "default_schema_name", _defaultSchemaName, comparedEntry._defaultSchemaName, Enumerations.FieldDifferenceType.MainEntry));
                entriesMatch = false;
            }

            if (_isFixedRole != comparedEntry._isFixedRole)
            {
                if (fields == null)
                {
                    fields = new List<Comparison.SchemaDifferenceField>();
                }
                fields.Add(new Comparison.SchemaDifferenceField("IsFixedRole", "is_fixed_role", _isFixedRole.ToString(), comparedEntry._isFixedRole.ToString(), Enumerations.FieldDifferenceType.MainEntry));
                entriesMatch = false;
            }

            if (!options.IgnorePrincipalLogins && !Comparison.ComparisonHelper.CompareString(_loginName, comparedEntry._loginName, options.UseCaseSensitiveMatching))
            {
                if (fields == null)
                {
                    fields = new List<Comparison.SchemaDifferenceField>();
                }
                fields.Add(new Comparison.SchemaDifferenceField("LoginName", "login_name", _loginName, comparedEntry._loginName, Enumerations.FieldDifferenceType.MainEntry));
                entriesMatch = false;
            }

            if (!Comparison.ComparisonHelper.CompareString(_asymmetricKeyName, comparedEntry._asymmetricKeyName, options.UseCaseSensitiveMatching))
            {
                if (fields == null)
                {
                    fields = new List<Comparison.SchemaDifferenceField>();
                }
                fields.Add(new Comparison.SchemaDifferenceField("AsymmetricKeyName", "asymmetric_key_name", _asymmetricKeyName, comparedEntry._asymmetricKeyName, Enumerations.FieldDifferenceType.MainEntry));
                entriesMatch = false;
            }

            if (!Comparison.ComparisonHelper.CompareString(_certificateName, comparedEntry._certificateName, options.UseCaseSensitiveMatching))
            {
                if (fields == null)
                {
                    fields = new List<Comparison.SchemaDifferenceField>();
                }
                fields.Add(new Comparison.SchemaDifferenceField("CertificateName", "certificate_name", _certificateName, comparedEntry._certificateName, Enumerations.FieldDifferenceType.MainEntry));
                entriesMatch = false;
            }

            differenceFields = fields;
            return entriesMatch;
        }

        #endregion
        
        #region Abstract Members

        /// <summary>
        /// A list of schema entries referenced by this database object.
        /// </summary>
        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get { return new List<SysEntry>() ; }
        }

        /// <summary>
        /// The object containing this object.
        /// </summary>
        [XmlIgnore]
        internal override SysEntry ParentObjectInternal
        {
            get { return null; }
        }

        /// <summary>
        /// Identifies the integral identifier of the database object.
        /// </summary>
        [XmlIgnore]
        public override int ObjectMajorId
        {
            get { return _principalID; }
        }

        /// <summary>
        /// Identifies the type-relative integral identifier of the database object.
        /// </summary>
        [XmlIgnore]
        public override int ObjectMinorId
        {
            get { return 0; }
        }

        /// <summary>
        /// The name of the database object.
        /// </summary>
        [XmlIgnore]
        public override string ObjectName
        {
            get { return _name; }
        }

        /// <summary>
        /// The integral identifier of the parent of the database object.
        /// </summary>
        [XmlIgnore]
        public override int ParentObjectMajorId
        {
            get { return 0; }
        }

        /// <summary>
        /// The schema identifier of the database object.
        /// </summary>
        [XmlIgnore]
        public override int ObjectSchemaId
        {
            get { return 0; }
        }

        /// <summary>
        /// The principal identifier of the database object.
        /// </summary>
        [XmlIgnore]
        public override int ObjectPrincipalId
        {
            get { return 0; }
        }

        /// <summary>
        /// Identifies the class-relative identifier of the database object.
        /// </summary>
        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        {
            get { return DatabaseObjectClass.DatabasePrincipal; }
        }

        /// <summary>
        /// Identifies the subclass-relative identifier of the database object.
        /// </summary>
        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get { return DatabaseObjectSubClass.DatabaseUser; }
        }

        /// <summary>
        /// The minimum server version that supports this object.
        /// </summary>
        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get { return DatabaseServerVersion.SqlServer2000; }
        }

        /// <summary>
        /// Determines if the specified server version can process this object within a transaction.
        /// </summary>
        /// <param name="serverVersion">The server version to use in the determination of transactability.</param>
        /// <returns>A value indicating whether this schema entry is transactable for the specified server version.</returns>
        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return true;
        }

        /// <summary>
        /// Determines if dependent objects must be compared in addition to this object.
        /// </summary>
        [XmlIgnore]
        public override bool RequiresDependencyChecking
        {
            get { return false; }
        }

        /// <summary>
        /// The noun that represents an instance of this type of schema entry.
        /// </summary>
        [XmlIgnore]
        public override string RepresentativeNoun
        {
            get { return "Database User"; }
        }

        /// <summary>
        /// The pluralized form of the noun that represents an instance of this type of schema entry.
        /// </summary>
        [XmlIgnore]
        public override string RepresentativePlural
        {
            get { return "Database Users"; }
        }

        /// <summary>
        /// Icon representing this object class.
        /// </summary>
        [XmlIgnore]
        public override Image Icon
        {
            get { return Properties.Resources.SysDatabaseUser; }
        }

        /// <summary>
        /// Determines whether an object is available for inclusion in to comparison.
        /// </summary>
        /// <returns>A value indicating whether an object is available for comparison.</returns>
        [XmlIgnore]
        public override bool IsComparable
        {
            get { return !Comparison.ComparisonHelper.IsBuiltInPrincipalOrSchemaName(_name); }
        }

        /// <summary>
        /// Determines whether an object has ownership and can be assigned to a database user or database role.
        /// </summary>
        [XmlIgnore]
        public override bool HasOwner
        {
            get { return true; }
        }

        /// <summary>
        /// Determines whether an object resides within a schema. Objects existing within a schema are named ownedBySchema.owned instead of just owned.
        /// </summary>
        /// <remarks>This property only applies to database objects that can be owned by a database user or role.</remarks>
        [XmlIgnore]
        public override bool IsSchemaScoped
        {
            get { return false; }
        }

        /// <summary>
        /// Generates the necessary script to create this object.
        /// </summary>
        /// <param name="generationType">The type of SQL script to be generated.</param>
        /// <param name="options">Generation options.</param>
        /// <param name="serverVersion">The server version to generate SQL for.</param>
        /// <returns>The generated script.</returns>
        public override Generation.ScriptStorage Script(ScriptGenerationType generationType, Configuration.GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (options == null)
            {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }

            System.Text.StringBuilder buffer = new System.Text.StringBuilder(256);
            List<string> commands = new List<string>();
            List<Generation.ScriptGenerationWarning> warnings = new List<Generation.ScriptGenerationWarning>(0);

            switch (generationType)
            {
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2005))
                    {
                        switch (this._type)
                        {
                            case DatabasePrincipalType.SqlUser:
                            case DatabasePrincipalType.WindowsUser:
                            case DatabasePrincipalType.WindowsGroup:
                                if (!String.IsNullOrEmpty(this._loginName))
                                {
                                    buffer.AppendLine("IF EXISTS (SELECT * FROM [sys].[server_principals] WHERE [name] = '" + _loginName.EscapeSqlQuotes() + "')");
                                    buffer.AppendLine("BEGIN");
                                    buffer.Append("  CREATE USER ");
                                    buffer.AppendLine(this._name.DelimitSqlIdentifier());
                                    buffer.Append("  FOR LOGIN ");
                                    buffer.Append(this._loginName.DelimitSqlIdentifier());

                                    if (!String.IsNullOrEmpty(this._defaultSchemaName))
                                    {
                                        buffer.AppendLine();
                                        buffer.Append("WITH DEFAULT_SCHEMA = ");
                                        buffer.Append(this._defaultSchemaName.DelimitSqlIdentifier());
                                        buffer.AppendLine(";");
                                    }
                                    else
                                    {
                                        buffer.AppendLine(";");
                                    }

                                    buffer.AppendLine("END");
                                    buffer.AppendLine("ELSE");
                                    buffer.AppendLine("BEGIN");
                                    buffer.Append("  CREATE USER ");
                                    buffer.AppendLine(this._name.DelimitSqlIdentifier());
                                    buffer.Append("  WITHOUT LOGIN");
                                    if (!String.IsNullOrEmpty(this._defaultSchemaName))
                                    {
                                        buffer.AppendLine();
                                        buffer.Append("  WITH DEFAULT_SCHEMA = ");
                                        buffer.Append(this._defaultSchemaName.DelimitSqlIdentifier());
                                        buffer.AppendLine(";");
                                    }
                                    else
                                    {
                                        buffer.AppendLine(";");
                                    }
                                    buffer.AppendLine("END");
                                }
                                else
                                {
                                    buffer.Append("CREATE USER ");
                                    buffer.AppendLine(this._name.DelimitSqlIdentifier());
                                    buffer.Append("WITHOUT LOGIN");
                                    if (!String.IsNullOrEmpty(this._defaultSchemaName))
                                    {
                                        buffer.AppendLine();
                                        buffer.Append("WITH DEFAULT_SCHEMA = ");
                                        buffer.Append(this._defaultSchemaName.DelimitSqlIdentifier());
                                        buffer.Append(";");
                                    }
                                    else
                                    {
                                        buffer.Append(";");
                                    }
                                }

                                break;
                            case DatabasePrincipalType.UserMappedToACertificate:
                            case DatabasePrincipalType.UserMappedToAnAsymmetricKey:
                                buffer.Append("CREATE USER ");
                                buffer.AppendLine(this._name.DelimitSqlIdentifier());

                                if (this._type == DatabasePrincipalType.UserMappedToACertificate)
                                {
                                    buffer.Append("FOR CERTIFICATE ");
                                    buffer.Append(this._certificateName.DelimitSqlIdentifier());
                                }
                                else
                                {
                                    buffer.Append("FOR ASYMMETRIC KEY ");
                                    buffer.Append(this._asymmetricKeyName.DelimitSqlIdentifier());
                                }

                                if (!String.IsNullOrEmpty(this._defaultSchemaName))
                                {
                                    buffer.AppendLine();
                                    buffer.Append("WITH DEFAULT_SCHEMA = ");
                                    buffer.Append(this._defaultSchemaName.DelimitSqlIdentifier());
                                    buffer.Append(";");
                                }
                                else
                                {
                                    buffer.Append(";");
                                }

                                break;
                        }
                    }
                    else //Versions older than SQL Server 2005 don't support users mapped to certificates or asymmetric keys.
                    {
                        if (this._type == DatabasePrincipalType.UserMappedToACertificate || this._type == DatabasePrincipalType.UserMappedToAnAsymmetricKey)
                        {
                            warnings.Add(new Generation.ScriptGenerationWarning(Enumerations.ScriptGenerationWarningLevel.Critical, string.Format(System.Globalization.CultureInfo.CurrentCulture, Properties.Strings.SysDatabaseUser_Cannot_create_certificate_or_asymmetric_key_mapped_users_in_versions_of_SQL_Server_prior_to_2005__User__0__will_not_be_created_, ObjectDesriptiveName), this));
                        }
                        else
                        {
                            buffer.Append("sp_adduser @loginame = '");
                            buffer.Append(this._loginName.EscapeSqlQuotes());
                            buffer.Append("', @name_in_db = '");
                            buffer.Append(this._name.EscapeSqlQuotes());
                            buffer.Append("';");
                        }
                    }

                    commands.Add(buffer.ToString());

                    if (!this.Permissions.Any(permission => permission.Class == DatabaseObjectClass.Database && (permission.State == DatabasePermissionState.Grant || permission.State == DatabasePermissionState.GrantWithGrantOption) && permission.PermissionName.Equals("CONNECT", StringComparison.OrdinalIgnoreCase)))
                    {
                        buffer.Length = 0;
                        buffer.AppendLine("REVOKE CONNECT");
                        buffer.Append("FROM " + this._name.DelimitSqlIdentifier());
                        buffer.Append(";");
                        commands.Add(buffer.ToString());
                    }
                    break;
                case ScriptGenerationType.Alter:
                    if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2005))
                    {
                        if (!String.IsNullOrEmpty(this._defaultSchemaName))
                        {
                            buffer.Append("ALTER USER ");
                            buffer.AppendLine(this._name.DelimitSqlIdentifier());
                            buffer.Append("WITH DEFAULT_SCHEMA = ");
                            buffer.Append(this._defaultSchemaName.DelimitSqlIdentifier());
                            buffer.Append(";");
                            commands.Add(buffer.ToString());
                        }
                        else
                        {
                            return null;
                        }
                    }
                    else
                    {
                        return null;
                    }
                    break;
                case ScriptGenerationType.ChangeUserLogin:
                    if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2005))
                    {
                        buffer.Append("ALTER USER ");
                        buffer.AppendLine(this._name.DelimitSqlIdentifier());

                        if (!String.IsNullOrEmpty(this._defaultSchemaName))
                        {
                            buffer.Append("WITH DEFAULT_SCHEMA = ");
                            buffer.Append(this._defaultSchemaName.DelimitSqlIdentifier());
                            buffer.Append(", LOGIN = " );
                            buffer.Append(this._loginName.DelimitSqlIdentifier());
                            buffer.Append(";");
                        }
                        else
                        {
                            buffer.Append("WITH LOGIN = " );
                            buffer.Append(this._loginName.DelimitSqlIdentifier());
                            buffer.Append(";");
                        }
                    }
                    else
                    {
                        buffer.AppendLine("EXEC sp_change_users_login @Action          = 'Update_One',");
                        buffer.Append("                           @UserNamePattern = '");
                        buffer.Append(this._name.EscapeSqlQuotes());
                        buffer.AppendLine("',");
                        buffer.Append("                           @LoginName       = '");
                        buffer.Append(this._loginName.EscapeSqlQuotes());
                        buffer.Append("';");
                    }

                    commands.Add(buffer.ToString());
                    break;
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2005))
                    {
                        buffer.Append("DROP USER ");
                        buffer.Append(this._name.DelimitSqlIdentifier());
                        buffer.Append(";");
                    }
                    else
                    {
                        buffer.Append("sp_dropuser '");
                        buffer.Append(this._name.EscapeSqlQuotes());
                        buffer.Append("';");
                    }
                    commands.Add(buffer.ToString());
                    break;
            }

            return new Generation.ScriptStorage(commands, warnings, this, serverVersion, generationType);
        }

        /// <summary>
        /// Gets SQL that can be used to query the database server to determine whether this particular element is already present on the server.
        /// </summary>
        /// <param name="serverVersion">The server version to generate SQL for.</param>
        /// <returns>SQL that can be used to query the database server.</returns>
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            System.Text.StringBuilder statementBuffer = new System.Text.StringBuilder(128);

            if (serverVersion == DatabaseServerVersion.SqlServer2000)
            {
                statementBuffer.Append("SELECT * FROM [sysusers] ");
                statementBuffer.Append("WHERE ");
                statementBuffer.Append("[name] = '");
                statementBuffer.Append(Name.EscapeSqlQuotes());
                statementBuffer.Append("'");
            }
            else
            {
                statementBuffer.Append("SELECT * FROM [sys].[database_principals] ");
                statementBuffer.Append("WHERE ");
                statementBuffer.Append("[name] = '");
                statementBuffer.Append(Name.EscapeSqlQuotes());
                statementBuffer.Append("'");
            }


            return statementBuffer.ToString();
        }

        /// <summary>
        /// Identifies the minimum database server version with which this entry is compatible.
        /// </summary>
        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                DatabaseServerVersion result = DatabaseServerVersion.SqlServer2000;
                if (!String.IsNullOrEmpty(_defaultSchemaName))
                {
                    result = DatabaseServerVersion.SqlServer2005;
                }
                if (_type == DatabasePrincipalType.UserMappedToACertificate || _type == DatabasePrincipalType.UserMappedToAnAsymmetricKey)
                {
                    result = DatabaseServerVersion.SqlServer2005;
                }
                return result;
            }
        }

        #endregion
    }
}
