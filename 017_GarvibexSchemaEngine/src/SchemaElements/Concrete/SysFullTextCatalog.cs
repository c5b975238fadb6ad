namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Drawing;
    using System.Text;
    using System.Xml.Serialization;

    using Garvibex.SchemaEngine;
    using Garvibex.SchemaEngine.Comparison;
    using Garvibex.SchemaEngine.Configuration;
    using Garvibex.SchemaEngine.Enumerations;
    using Garvibex.SchemaEngine.Generation;
    using Garvibex.SchemaEngine.Properties;

    using GarbeNix.Common.Sql;
    
    /// <summary>
    /// Encapsulates a Full Text Catalog
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
    public sealed class SysFullTextCatalog : SysEntry
    {
        private int _fulltextCatalogID;
        private string _name = string.Empty;
        private string _path = string.Empty;
        private bool _isDefault;
        private bool _isAccentSensitivityOn;
        private int _dataSpaceID;
        private int _fileID;
        private int _principalID;

        public override bool CanAlter(IList<SchemaDifferenceField> differenceFields, SynchronizationDirection direction, out ScriptGenerationType alternateScriptGenerationType)
        {
            alternateScriptGenerationType = ScriptGenerationType.Alter;

            foreach (SchemaDifferenceField differenceField in differenceFields)
            {
                if (differenceField.FieldName == "IsAccentSensitivityOn")
                {
                    alternateScriptGenerationType = ScriptGenerationType.FullTextCatalogRebuild;
                }
                else if (differenceField.FieldName != "IsDefault")
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// The support generated when issuing an alter script (if supported)
        /// </summary>
        [XmlIgnore]
        public override AlterGenerationSupport SupportsAlter
        {
            get { return AlterGenerationSupport.Extended; }
        }

        /// <summary>
        /// Gets or sets the fulltext catalog ID.
        /// </summary>
        public int FulltextCatalogID
        {
            get { return this._fulltextCatalogID; }
            set { this._fulltextCatalogID = value; }
        }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        public string Name
        {
            get { return this._name; }
            set { this._name = value; }
        }
        /// <summary>
        /// Gets or sets the path.
        /// </summary>
        public string Path
        {
            get { return this._path; }
            set { this._path = value; }
        }

        /// <summary>
        /// Gets or sets the is default.
        /// </summary>
        public bool IsDefault
        {
            get { return this._isDefault; }
            set { this._isDefault = value; }
        }

        /// <summary>
        /// Gets or sets the is accent sensitivity on.
        /// </summary>
        public bool IsAccentSensitivityOn
        {
            get { return this._isAccentSensitivityOn; }
            set { this._isAccentSensitivityOn = value; }
        }

        /// <summary>
        /// Gets or sets the data space id.
        /// </summary>
        public int DataSpaceID
        {
            get { return this._dataSpaceID; }
            set { this._dataSpaceID = value; }
        }

        /// <summary>
        /// Gets or sets the file id.
        /// </summary>
        public int FileID
        {
            get { return this._fileID; }
            set { this._fileID = value; }
        }

        /// <summary>
        /// Gets or sets the principal id.
        /// </summary>
        public int PrincipalID
        {
            get { return this._principalID; }
            set { this._principalID = value; }
        }

        public SysFullTextCatalog()
        {
        }

        public SysFullTextCatalog(SysFullTextCatalog SourceObject)
        {
            this.Container = SourceObject.Container;
            this._fulltextCatalogID = SourceObject.FulltextCatalogID;
            this._name = SourceObject.Name;
            this._path = SourceObject.Path;
            this._isDefault = SourceObject.IsDefault;
            this._isAccentSensitivityOn = SourceObject.IsAccentSensitivityOn;
            this._dataSpaceID = SourceObject.DataSpaceID;
            this._fileID = SourceObject.FileID;
            this._principalID = SourceObject.PrincipalID;
        }

        private SysFullTextCatalog(IDataReader DataReader)
        {
            this.FromDataReader(DataReader);
        }


        /// <summary>
        /// Constructs the schema object from a SqlDataReader.
        /// </summary>
        /// <returns>True when no more records are available.</returns>
        public override bool FromDataReader(IDataReader dataReader)
        {


            if (!dataReader.IsDBNull(0)) // fulltext_catalog_id
                this._fulltextCatalogID = dataReader.GetInt32(0);

            if (!dataReader.IsDBNull(1)) // name
                this._name = dataReader.GetString(1);

            if (!dataReader.IsDBNull(2)) // path
                this._path = dataReader.GetString(2);

            if (!dataReader.IsDBNull(3)) // is_default
                this._isDefault = dataReader.GetBoolean(3);

            if (!dataReader.IsDBNull(4)) // is_accent_sensitivity_on
                this._isAccentSensitivityOn = dataReader.GetBoolean(4);

            if (!dataReader.IsDBNull(5)) // data_space_id
                this._dataSpaceID = dataReader.GetInt32(5);

            if (!dataReader.IsDBNull(6)) // file_id
                this._fileID = dataReader.GetInt32(6);

            if (!dataReader.IsDBNull(7)) // principal_id
                this._principalID = dataReader.GetInt32(7);

            return !dataReader.Read();
        }

        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysFullTextCatalog))
            {
                differenceFields = null;
                return false;
            }

            SysFullTextCatalog CompObject = entry as SysFullTextCatalog;

            List<SchemaDifferenceField> diffFields = null;

            bool eq = true;

            // path
            if (!ComparisonHelper.CompareString(this._path, CompObject._path, (options.UseCaseSensitiveMatching)))
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField("Path", "path", this._path, CompObject._path, FieldDifferenceType.MainEntry));
                eq = false;
            }

            if (!options.IgnoreFullTextCatalogueDefaultSelection)
            {
                // is_default
                if (this._isDefault != CompObject._isDefault)
                {
                    if (diffFields == null)
                        diffFields = new List<SchemaDifferenceField>();
                    diffFields.Add(new SchemaDifferenceField("IsDefault", "is_default", this._isDefault.ToString(), CompObject._isDefault.ToString(), FieldDifferenceType.MainEntry));
                    eq = false;
                }
            }

            if (!options.IgnoreFullTextIndexAccentSensitivity)
            {
                // is_accent_sensitivity_on
                if (this._isAccentSensitivityOn != CompObject._isAccentSensitivityOn)
                {
                    if (diffFields == null)
                        diffFields = new List<SchemaDifferenceField>();
                    diffFields.Add(new SchemaDifferenceField("IsAccentSensitivityOn", "is_accent_sensitivity_on", this._isAccentSensitivityOn.ToString(), CompObject._isAccentSensitivityOn.ToString(), FieldDifferenceType.MainEntry));
                    eq = false;
                }
            }

            if (!options.IgnoreFileGroupAssignments)
            {
                // data_space_id
                string tableFileGroup = Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, this._dataSpaceID);
                string compFileGroup = CompObject.Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, CompObject._dataSpaceID);
                if (!ComparisonHelper.CompareString(tableFileGroup, compFileGroup, options.UseCaseSensitiveMatching))
                {
                    if (diffFields == null)
                        diffFields = new List<SchemaDifferenceField>();
                    diffFields.Add(new SchemaDifferenceField("DataSpaceID", "data_space_id", tableFileGroup, compFileGroup, FieldDifferenceType.MainEntry));
                    eq = false;
                }
            }

            if (!options.IgnoreObjectPrincipals)
            {
                // principal_id
                string tablePrincipal = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, this._principalID);
                string compPrincipal = CompObject.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, CompObject._principalID);

                if (!ComparisonHelper.CompareString(tablePrincipal, compPrincipal, options.UseCaseSensitiveMatching))
                {
                    if (diffFields == null)
                        diffFields = new List<SchemaDifferenceField>();
                    diffFields.Add(new SchemaDifferenceField("PrincipalID", "principal_id", tablePrincipal, compPrincipal, FieldDifferenceType.MainEntry));
                    eq = false;
                }
            }

            differenceFields = diffFields;
            return eq;

        }

        [XmlIgnore()]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> retVal = new List<SysEntry>();

                SysEntry dataSpace = this.Container.GetClassedObject
                    (DatabaseObjectClass.DataSpace, this._dataSpaceID);
                if (dataSpace != null)
                    retVal.Add(dataSpace);

                SysEntry dbPrincipal = this.Container.GetClassedObject
                    (DatabaseObjectClass.DatabasePrincipal, this._principalID);
                if (dbPrincipal != null)
                    retVal.Add(dbPrincipal);

                return retVal;
            }
        }

        [XmlIgnore()]
        internal override SysEntry ParentObjectInternal
        {
            get
            {
                return this.Container.GetClassedObject(DatabaseObjectClass.DataSpace, this._dataSpaceID);
            }
        }

        [XmlIgnore()]
        public override int ObjectMajorId
        {
            get { return this._fulltextCatalogID; }
        }

        [XmlIgnore()]
        public override int ObjectMinorId
        {
            get { return 0; }
        }

        [XmlIgnore()]
        public override string ObjectName
        {
            get { return this._name; }
        }

        [XmlIgnore()]
        public override int ParentObjectMajorId
        {
            get { return 0; }
        }

        [XmlIgnore()]
        public override int ObjectSchemaId
        {
            get { return 0; }
        }

        [XmlIgnore()]
        public override int ObjectPrincipalId
        {
            get { return this._principalID; }
        }

        [XmlIgnore()]
        public override DatabaseObjectClass ObjectClass
        {
            get { return DatabaseObjectClass.FullTextCatalog; }
        }

        [XmlIgnore()]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get { return DatabaseObjectSubClass.FullTextCatalog; }
        }

        /// <summary>
        /// Gets the minimum database compatibility level that this database object
        /// can be used within.
        /// </summary>
        [XmlIgnore()]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get { return DatabaseServerVersion.SqlServer2005; }
        }

        /// <summary>
        /// Indicates whether or not a specific object type can participate in a transaction.
        /// </summary>
        /// <param name="serverVersion">The Version of the target server.</param>
        /// <returns>True when the object can participate in a transaction, false otherwise.</returns>
        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return false;
        }

        /// <summary>
        /// Identifies whether an element can be transacted when generating
        /// a create, drop or drop-create script.
        /// </summary>
        /// <param name="generationType">Alter, Create or Drop to indicate the type of script</param>
        /// <returns>A member of the NonTransactableItemPosition enumeration</returns>
        public override NonTransactableItemPosition NonTransactablePosition(ScriptGenerationType generationType)
        {
            // if dropping then we must drop before
            if (generationType == ScriptGenerationType.Drop || generationType == ScriptGenerationType.DropPostCreate)
                return NonTransactableItemPosition.Before;

            // otherwise it must be create...so after
            return NonTransactableItemPosition.After;
        }

        /// <summary>
        /// Returns "true" if this object requires that it be checked for dependencies when any object of
        /// its type is removed from the database.
        /// </summary>
        [XmlIgnore()]
        public override bool RequiresDependencyChecking
        {
            get { return false; }
        }

        [XmlIgnore()]
        public override string RepresentativeNoun
        {
            get { return "Full Text Catalog"; }
        }

        [XmlIgnore()]
        public override string RepresentativePlural
        {
            get { return "Full Text Catalogs"; }
        }

        [XmlIgnore()]
        public override Image Icon
        {
            get { return Resources.SysFullTextCatalog; }
        }

        [XmlIgnore()]
        public override bool IsComparable
        {
            get { return true; }
        }

        [XmlIgnore()]
        public override bool HasOwner
        {
            get { return true; }
        }

        [XmlIgnore()]
        public override bool IsSchemaScoped
        {
            get { return false; }
        }

        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (options == null)
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

            StringBuilder retVal = new StringBuilder(256);
            List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);

            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    retVal.Append("DROP FULLTEXT CATALOG ");
                    retVal.Append(this._name.DelimitSqlIdentifier());
                    retVal.Append(";");
                    break;

                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    retVal.Append("CREATE FULLTEXT CATALOG ");
                    retVal.AppendLine(this._name.DelimitSqlIdentifier());

                    // SQL Azure does not support file location specification
                    if (VersionHelper.IsLowerThan(serverVersion, DatabaseServerVersion.SqlServer2008))
                    {
                        // include data space
                        if (this._dataSpaceID > 0 && !options.IsAzureTarget)
                        {
                            SysEntry dataSpace = this.Container.GetClassedObject
                                (DatabaseObjectClass.DataSpace, this._dataSpaceID);
                            if (dataSpace != null)
                            {
                                retVal.Append("ON FILEGROUP ");
                                retVal.AppendLine(dataSpace.ObjectName.DelimitSqlIdentifier());
                            }
                        }

                        // include path
                        if (!string.IsNullOrEmpty(this._path))
                        {
                            retVal.Append("IN PATH '");
                            retVal.Append(this._path.EscapeSqlQuotes());
                            retVal.AppendLine("'");
                        }
                    }

                    if (this._isAccentSensitivityOn)
                        retVal.AppendLine("WITH ACCENT_SENSITIVITY = ON");
                    else
                        retVal.AppendLine("WITH ACCENT_SENSITIVITY = OFF");

                    if (this._isDefault)
                        retVal.AppendLine("AS DEFAULT");

                    string owner = this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, this._principalID);
                    if (!string.IsNullOrEmpty(owner))
                    {
                        retVal.Append("AUTHORIZATION ");
                        retVal.Append(owner.DelimitSqlIdentifier());
                        retVal.Append(";");
                    }

                    break;

                case ScriptGenerationType.Alter:

                    retVal.Append("ALTER FULLTEXT CATALOG ");
                    retVal.AppendLine(this._name.DelimitSqlIdentifier());

                    if (this._isDefault)
                        retVal.Append("AS DEFAULT;");
                    else
                        return null;

                    break;

                case ScriptGenerationType.FullTextCatalogRebuild:

                    retVal.Append("ALTER FULLTEXT CATALOG ");
                    retVal.AppendLine(this._name.DelimitSqlIdentifier());

                    // The catalog needs to be changed to accept sensitivity on before
                    // rebuilding the indexes, so this is now required.
                    if (this._isAccentSensitivityOn)
                    {
                        retVal.AppendLine("REBUILD WITH ACCENT_SENSITIVITY = ON;");
                    }
                    else
                    {
                        retVal.AppendLine("REBUILD WITH ACCENT_SENSITIVITY = OFF;");
                    }

                    // now make it default if required...
                    if (this._isDefault)
                    {
                        retVal.Append("ALTER FULLTEXT CATALOG ");
                        retVal.Append(this._name.DelimitSqlIdentifier());
                        retVal.Append(" AS DEFAULT;");
                    }

                    break;

            }

            return new ScriptStorage(new string[] { retVal.ToString() }, warnings, this, serverVersion, generationType);
        }

        /// <summary>
        /// Generates a Sql Statement used to determine
        /// if an object exists in a database.
        /// </summary>
        /// <returns>A string containing Sql.</returns>
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            StringBuilder returnValue = new StringBuilder(128);
            returnValue.Append("SELECT * FROM [sys].[fulltext_catalogs] ");
            returnValue.Append("WHERE ");
            returnValue.Append("[name] = ");
            returnValue.Append("'");
            returnValue.Append(this._name.EscapeSqlQuotes());
            returnValue.Append("'");

            return returnValue.ToString();
        }

        /// <summary>
        /// Gets the Database Compatibility Level that is reflected within
        /// the database.
        /// </summary>
        [XmlIgnore()]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get { return DatabaseServerVersion.SqlServer2005; }
        }
    }
}
