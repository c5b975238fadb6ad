using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Properties;
using System.CodeDom.Compiler;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete {
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysServiceQueue : SysObject
    {

		#region Fields (12) 

        private string _name = string.Empty;
        private int _objectID;
        private int _principalID;
        private int _schemaID;
        private short _maxReaders;
        private string _activationProcedure = string.Empty;
        private int _executeAsPrincipalID;
        private bool _isActivationEnabled;
        private bool _isReceiveEnabled;
        private bool _isEnqueueEnabled;
        private bool _isRetentionEnabled;
        private int _dataSpaceID;

		#endregion Fields 

		#region Constructors (3) 
        #region Public Constructors (2) 

        public SysServiceQueue() {
        }

        public SysServiceQueue(SysServiceQueue SourceObject)
        {
			Container = SourceObject.Container;
            _name = SourceObject.Name;
            _objectID = SourceObject.ObjectId;
            _principalID = SourceObject.PrincipalId;
            _schemaID = SourceObject.SchemaId;
            _maxReaders = SourceObject.MaxReaders;
            _activationProcedure = SourceObject.ActivationProcedure;
            _executeAsPrincipalID = SourceObject.ExecuteAsPrincipalID;
            _isActivationEnabled = SourceObject.IsActivationEnabled;
            _isReceiveEnabled = SourceObject.IsReceiveEnabled;
            _isEnqueueEnabled = SourceObject.IsEnqueueEnabled;
            _isRetentionEnabled = SourceObject.IsRetentionEnabled;
            _dataSpaceID = SourceObject.DataSpaceID;
        }

        #endregion Public Constructors 
        #region Private Constructors (1) 

        private SysServiceQueue(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        #endregion Private Constructors 

		#endregion Constructors 

		#region Properties (26) 

        public override bool CanAlter(IList<SchemaDifferenceField> differenceFields, SynchronizationDirection direction, out ScriptGenerationType alternateScriptGenerationType) {
            alternateScriptGenerationType = ScriptGenerationType.Alter;
            return differenceFields.All(sdf => sdf.FieldName != "DataSpaceID");
        }

        /// <summary>
        /// Gets optional alter support level (extended, basic or none)
        /// </summary>
        [XmlIgnore]
        public override AlterGenerationSupport SupportsAlter
        {
            get { return AlterGenerationSupport.Extended; }
        }

        public override string Name { get { return _name; } set { _name = value; } }

        public override int ObjectId { get { return _objectID; } set { _objectID = value; } }

        public override int PrincipalId { get { return _principalID; } set { _principalID = value; } }

        public override int SchemaId { get { return _schemaID; } set { _schemaID = value; } }

        public short MaxReaders { get { return _maxReaders; } set { _maxReaders = value; } }

        public string ActivationProcedure { get { return _activationProcedure; } set { _activationProcedure = value; } }

        public int ExecuteAsPrincipalID { get { return _executeAsPrincipalID; } set { _executeAsPrincipalID = value; } }

        public bool IsActivationEnabled { get { return _isActivationEnabled; } set { _isActivationEnabled = value; } }

        public bool IsReceiveEnabled { get { return _isReceiveEnabled; } set { _isReceiveEnabled = value; } }

        public bool IsEnqueueEnabled { get { return _isEnqueueEnabled; } set { _isEnqueueEnabled = value; } }

        public bool IsRetentionEnabled { get { return _isRetentionEnabled; } set { _isRetentionEnabled = value; } }

        public int DataSpaceID { get { return _dataSpaceID; } set { _dataSpaceID = value; } }
 
        #endregion Properties 
		#region Methods (38) 

		#region Public Methods (9) 

        /// <summary>
        /// Fill the queue from a reader containing its properties
        /// </summary>
        /// <param name="dataReader">The data reader.</param>
        /// <returns></returns>
        public override bool FromDataReader(IDataReader dataReader)
        {
            if (!dataReader.IsDBNull(0))
                _name = dataReader.GetString(0);

            if (!dataReader.IsDBNull(1))
                _objectID = dataReader.GetInt32(1);

            if (!dataReader.IsDBNull(2))
                _principalID = dataReader.GetInt32(2);

            if (!dataReader.IsDBNull(3))
                _schemaID = dataReader.GetInt32(3);

            if (!dataReader.IsDBNull(4))
                _maxReaders = dataReader.GetInt16(4);

            if (!dataReader.IsDBNull(5))
                _activationProcedure = dataReader.GetString(5);

            if (!dataReader.IsDBNull(6))
                _executeAsPrincipalID = dataReader.GetInt32(6);

            if (!dataReader.IsDBNull(7))
                _isActivationEnabled = dataReader.GetBoolean(7);

            if (!dataReader.IsDBNull(8))
                _isReceiveEnabled = dataReader.GetBoolean(8);

            if (!dataReader.IsDBNull(9))
                _isEnqueueEnabled = dataReader.GetBoolean(9);

            if (!dataReader.IsDBNull(10))
                _isRetentionEnabled = dataReader.GetBoolean(10);

            if (!dataReader.IsDBNull(11))
                _dataSpaceID = dataReader.GetInt32(11);

            return(!dataReader.Read());
        }

        /// <summary>
        /// Test if the user object instance is equal to that parameter is.
        /// </summary>
        /// <param name="entry">The entry to compare with this one</param>
        /// <param name="options">The differences to check for</param>
        /// <param name="differenceFields">The different fields (columns) between the two compared tables</param>
        /// <param name="additionalDifferences">Any additional differences found</param>
        /// <returns><c>true</c> if the objects are the same; otherwise, <c>false</c>.</returns>
        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if(!(entry is SysServiceQueue))
            {
				differenceFields = null;
                return false;
            }
            var obj = entry as SysServiceQueue;

            List<SchemaDifferenceField> differences = null;
			bool result = true;

            if (!options.IgnoreObjectPrincipals && (_principalID != obj._principalID))
		    {
		        if(differences == null) {
		            differences = new List<SchemaDifferenceField>();
		        }
                differences.Add(new SchemaDifferenceField("PrincipalID", "principal_id", _principalID.ToString(), obj._principalID.ToString(), FieldDifferenceType.MainEntry));
                result = false;
            }

            var localSchemaName = Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);
            var remoteSchemaName = obj.Container.GetClassedObjectName(DatabaseObjectClass.Schema, obj._schemaID);

            if (!ComparisonHelper.CompareString(localSchemaName, remoteSchemaName, options.UseCaseSensitiveMatching))
            {
                if(differences == null) {
                    differences = new List<SchemaDifferenceField>();
                }
                differences.Add(new SchemaDifferenceField("SchemaID", "schema_id", localSchemaName, remoteSchemaName, FieldDifferenceType.MainEntry));
                result = false;
            }

            if (!options.IgnoreMaximumQueueReaders && (_maxReaders != obj._maxReaders))
            {
                if(differences == null) {
                    differences = new List<SchemaDifferenceField>();
                }
                differences.Add(new SchemaDifferenceField("MaxReaders", "max_readers", _maxReaders.ToString(), obj._maxReaders.ToString(), FieldDifferenceType.MainEntry));
                result = false;
            }

	        if (!ComparisonHelper.CompareString(_activationProcedure, obj._activationProcedure, options.UseCaseSensitiveMatching))
            {
                if(differences == null) {
                    differences = new List<SchemaDifferenceField>();
                }
                differences.Add(new SchemaDifferenceField("ActivationProcedure", "activation_procedure", _activationProcedure, obj._activationProcedure, FieldDifferenceType.MainEntry));
                result = false;
            }

            if(!options.IgnoreObjectExecuteAsPrincipals) {
                var localPrincipalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
                var remotePrincipalName = obj.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, obj._executeAsPrincipalID);

                if(!ComparisonHelper.CompareString(localPrincipalName, remotePrincipalName, options.UseCaseSensitiveMatching)) {
                    if(differences == null) {
                        differences = new List<SchemaDifferenceField>();
                    }
                    differences.Add(new SchemaDifferenceField("ExecuteAsPrincipalID", "execute_as_principal_id", localPrincipalName, remotePrincipalName, FieldDifferenceType.MainEntry));
                    result = false;
                }
            }

            if (_isActivationEnabled != obj._isActivationEnabled)
            {
                if(differences == null) {
                    differences = new List<SchemaDifferenceField>();
                }
                differences.Add(new SchemaDifferenceField("IsActivationEnabled", "is_activation_enabled", _isActivationEnabled.ToString(), obj._isActivationEnabled.ToString(), FieldDifferenceType.MainEntry));
                result = false;
            }

            if (_isReceiveEnabled != obj._isReceiveEnabled)
            {
                if(differences == null) {
                    differences = new List<SchemaDifferenceField>();
                }
                differences.Add(new SchemaDifferenceField("IsReceiveEnabled", "is_receive_enabled", _isReceiveEnabled.ToString(), obj._isReceiveEnabled.ToString(), FieldDifferenceType.MainEntry));
                result = false;
            }

            if (_isEnqueueEnabled != obj._isEnqueueEnabled)
            {
                if(differences == null) {
                    differences = new List<SchemaDifferenceField>();
                }
                differences.Add(new SchemaDifferenceField("IsEnqueueEnabled", "is_enqueue_enabled", _isEnqueueEnabled.ToString(), obj._isEnqueueEnabled.ToString(), FieldDifferenceType.MainEntry));
                result = false;
            }

            if (_isRetentionEnabled != obj._isRetentionEnabled)
            {
                if(differences == null) {
                    differences = new List<SchemaDifferenceField>();
                }
                differences.Add(new SchemaDifferenceField("IsRetentionEnabled", "is_retention_enabled", _isRetentionEnabled.ToString(), obj._isRetentionEnabled.ToString(), FieldDifferenceType.MainEntry));
                result = false;
            }

			differenceFields = differences;
            return result;
        }

        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                var entries = new List<SysEntry>();

                var tmp = Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
                if (tmp != null) entries.Add(tmp);

                tmp = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
                if (tmp != null) entries.Add(tmp);

                tmp = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
                if (tmp != null) entries.Add(tmp);

                tmp = Container.GetClassedObject(DatabaseObjectClass.DataSpace, _dataSpaceID);
                if (tmp != null) entries.Add(tmp);

                return entries;
            }
        }

        [XmlIgnore]
        internal override SysEntry ParentObjectInternal {
            get {
                return Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
            }
        }

        [XmlIgnore] public override int ObjectMajorId { get { return _objectID; } }

        [XmlIgnore] public override int ObjectMinorId { get { return 0; } }

        [XmlIgnore] public override string ObjectName { get { return _name; } }
        
        [XmlIgnore] public override int ParentObjectMajorId { get { return 0; } }

        [XmlIgnore] public override int ObjectSchemaId { get { return _schemaID; } }

        [XmlIgnore] public override int ObjectPrincipalId { get { return _principalID; } }

        [XmlIgnore] public override DatabaseObjectClass ObjectClass { get { return DatabaseObjectClass.ObjectOrColumn; } }

        [XmlIgnore] public override DatabaseObjectSubClass ObjectSubClass { get { return DatabaseObjectSubClass.ServiceQueue; } }

        [XmlIgnore] public override DatabaseServerVersion MinimumCompatibilityLevel { get { return DatabaseServerVersion.SqlServer2005; } }

        public override bool IsTransactable(DatabaseServerVersion serverVersion) { return true; }

        [XmlIgnore] public override bool RequiresDependencyChecking { get { return false; } }

        [XmlIgnore] public override string RepresentativeNoun { get { return "Service Queue"; } }

        [XmlIgnore] public override string RepresentativePlural { get { return "Service Queues"; } }

        [XmlIgnore] public override Image Icon { get { return Resources.SysServiceQueue; } }

        [XmlIgnore] public override bool IsComparable { get { return true; } }

        [XmlIgnore] public override bool HasOwner { get { return true; } }

        /// <summary>
        /// True if the object belongs to, and is named within the context of a schema
        /// </summary>
        [XmlIgnore]
        public override bool IsSchemaScoped { get { return true; } }

        [Localizable(false)]
        public override ScriptStorage Script(
            ScriptGenerationType generationType,
            GenerationOptions options,
            DatabaseServerVersion serverVersion)
        {
            if(options == null)
            {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }

            var builder = new StringBuilder(256);
            var warnings = new List<ScriptGenerationWarning>(0);

            switch(generationType)
            {
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    builder.Append("CREATE QUEUE ");
                    builder.Append(ObjectSchemaName.DelimitSqlIdentifier());
                    builder.Append(".");
                    builder.AppendLine(_name.DelimitSqlIdentifier());
                    builder.AppendLine("WITH");
                    builder.Append("  STATUS = ");
                    if(_isReceiveEnabled || _isEnqueueEnabled)
                        builder.AppendLine("ON,");
                    else
                        builder.AppendLine("OFF,");
                    builder.Append("  RETENTION = ");
                    builder.Append(_isRetentionEnabled ? "ON" : "OFF");
                    if (!String.IsNullOrEmpty(_activationProcedure)) {
                        builder.AppendLine(",");
                        builder.Append("  ACTIVATION (");
                        builder.Append("    STATUS = ");
                        builder.AppendLine(_isActivationEnabled ? "ON," : "OFF,");
                        builder.Append("    PROCEDURE_NAME = ");
                        builder.Append(_activationProcedure);
                        builder.AppendLine(",");
                        builder.Append("    MAX_QUEUE_READERS = ");
                        builder.Append(_maxReaders.ToString(CultureInfo.InvariantCulture));
                        builder.AppendLine(",");

                        if (_executeAsPrincipalID > 0) {
                            var executeAsPrincipal = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
                            if (executeAsPrincipal is SysDatabasePrincipal) {
                                var executeAsUser = executeAsPrincipal as SysDatabasePrincipal;
                                builder.Append("    EXECUTE AS ");
                                builder.AppendLine(executeAsUser.Name.DelimitSqlIdentifier());
                            }
                        } else
                            builder.AppendLine("    EXECUTE AS OWNER");

                        builder.Append("  )");
                    }

                    if (!options.IsAzureTarget) {
                        var aDataSpace = Container.GetClassedObject(DatabaseObjectClass.DataSpace, _dataSpaceID);
                        if (aDataSpace is SysFileGroup) {
                            builder.AppendLine().Append("ON ");
                            builder.Append(aDataSpace.ObjectName.DelimitSqlIdentifier());
                        }
                    }
                    builder.Append(";");
                    break;
                case ScriptGenerationType.DropPostCreate:
                case ScriptGenerationType.Drop:
                    builder.Append("DROP QUEUE ");
                    builder.Append(ObjectSchemaName.DelimitSqlIdentifier());
                    builder.Append(".");
                    builder.Append(_name.DelimitSqlIdentifier());
                    break;
                case ScriptGenerationType.Alter:
                    builder.Append("ALTER QUEUE ");
                    builder.Append(ObjectSchemaName.DelimitSqlIdentifier());
                    builder.Append(".");
                    builder.AppendLine(_name.DelimitSqlIdentifier());
                    builder.AppendLine("WITH");
                    builder.Append("  STATUS = ");
                    if (_isReceiveEnabled || _isEnqueueEnabled)
                        builder.AppendLine("ON,");
                    else
                        builder.AppendLine("OFF,");
                    builder.Append("  RETENTION = ");
                    builder.Append(_isRetentionEnabled ? "ON" : "OFF");
                    if (!String.IsNullOrEmpty(_activationProcedure))
                    {
                        builder.AppendLine(",");
                        builder.Append("  ACTIVATION (");
                        builder.Append("    STATUS = ");
                        builder.AppendLine(_isActivationEnabled ? "ON," : "OFF,");
                        builder.Append("    PROCEDURE_NAME = ");
                        builder.Append(_activationProcedure);
                        builder.AppendLine(",");
                        builder.Append("    MAX_QUEUE_READERS = ");
                        builder.Append(_maxReaders.ToString(CultureInfo.InvariantCulture));
                        builder.AppendLine(",");
                        if (_executeAsPrincipalID > 0)
                        {
                            var executeAsPrincipal = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
                            if (executeAsPrincipal is SysDatabasePrincipal) {
                                var executeAsUser = executeAsPrincipal as SysDatabasePrincipal;
                                builder.Append("    EXECUTE AS ");
                                builder.AppendLine(executeAsUser.Name.DelimitSqlIdentifier());
                            }
                        }
                        else
                            builder.AppendLine("    EXECUTE AS OWNER");
                        builder.Append("  );");
                    }
                    else
                    {
                        builder.AppendLine(",");
                        builder.Append("  ACTIVATION (DROP);");
                    }
                    break;
            }

            return new ScriptStorage(
                new[] { builder.ToString() },
                warnings,
                this,
                serverVersion,generationType);
        }

		#endregion Public Methods 
		#region Protected Methods (11) 

        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion) {
            var builder = new StringBuilder(128);
            builder.Append("SELECT * FROM [sys].[service_queues] ");
            builder.Append("WHERE ");
            builder.Append("[name] = '");
            builder.Append(_name.EscapeSqlQuotes());
            builder.Append("'");
            return builder.ToString();
        }

        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel { get { return DatabaseServerVersion.SqlServer2005; } }
 
        #endregion Protected Methods 

		#endregion Methods 

    }
}
