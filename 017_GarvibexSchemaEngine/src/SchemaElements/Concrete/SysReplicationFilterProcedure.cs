namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Text;
    using System.Xml.Serialization;
    using Garvibex.SchemaEngine.Comparison;
    using Garvibex.SchemaEngine.Configuration;
    using Garvibex.SchemaEngine.Enumerations;
    using Garvibex.SchemaEngine.Interfaces;
    using Garvibex.SchemaEngine.Interfaces.Extenders;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Sql;
    
    
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public class SysReplicationFilterProcedure : SysDefinableObject, IProgrammableObject, ISchemaScopedObject, IEntry, IResolvableTarget
    {
        private int _objectID;
        
        private int _principalID;
        
        private int _schemaID;
        
        private bool _usesAnsiNulls;
        
        private bool _usesQuotedIdentifier;
        
        private bool _isSchemaBound;
        
        private bool _isRecompiled;
        
        private bool _nullOnNullInput;
        
        private int _executeAsPrincipalID;
        
        private bool _isUserProcedure;
        
        [XmlIgnore()]
        public IEnumerable<SysParameter> Parameters
        {
            get
            {
                return this.Container.GetParametersForObject(this);
            }
        }
        
        [XmlIgnore()]
        public bool ParameterListRequiresBrackets
        {
            get
            {
                return false;
            }
        }
        
        [XmlIgnore()]
        public override bool RequiresAnsiNullQuotedIdentifierSettings
        {
            get
            {
                return true;
            }
        }
        
        [XmlIgnore()]
        public override string CreateClause
        {
            get
            {
                return "PROCEDURE";
            }
        }
        
        public IResolvedObject GetResolvedObject(IResolvableObject resolvableObject)
        {
            return new SysReplicationFilterProcedureSynonym(resolvableObject, this);
        }

        public override string Name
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
        
        public override int ObjectId
        {
            get
            {
                return this._objectID;
            }
            set
            {
                this._objectID = value;
            }
        }
        
        public override int PrincipalId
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
        
        public override int SchemaId
        {
            get
            {
                return this._schemaID;
            }
            set
            {
                this._schemaID = value;
            }
        }
        
        public override string Definition
        {
            get
            {
                return this._definition;
            }
            set
            {
                this._definition = value;
            }
        }
        
        public override bool UsesAnsiNulls
        {
            get
            {
                return this._usesAnsiNulls;
            }
            set
            {
                this._usesAnsiNulls = value;
            }
        }
        
        public override bool UsesQuotedIdentifier
        {
            get
            {
                return this._usesQuotedIdentifier;
            }
            set
            {
                this._usesQuotedIdentifier = value;
            }
        }
        
        public override bool IsSchemaBound
        {
            get
            {
                return this._isSchemaBound;
            }
            set
            {
                this._isSchemaBound = value;
            }
        }
        
        public bool IsRecompiled
        {
            get
            {
                return this._isRecompiled;
            }
            set
            {
                this._isRecompiled = value;
            }
        }
        
        public bool NullOnNullInput
        {
            get
            {
                return this._nullOnNullInput;
            }
            set
            {
                this._nullOnNullInput = value;
            }
        }
        
        public int ExecuteAsPrincipalID
        {
            get
            {
                return this._executeAsPrincipalID;
            }
            set
            {
                this._executeAsPrincipalID = value;
            }
        }
        
        public bool IsUserProcedure
        {
            get
            {
                return this._isUserProcedure;
            }
            set
            {
                this._isUserProcedure = value;
            }
        }

        // Backer variable generation and declarations
        private string _name = string.Empty;
        private CompressibleString _definition = string.Empty;
        public SysReplicationFilterProcedure()
        {
        }
        
        public SysReplicationFilterProcedure(SysReplicationFilterProcedure SourceObject)
        {
            this.Container = SourceObject.Container;
            this._name = SourceObject.Name;
            this._objectID = SourceObject.ObjectId;
            this._principalID = SourceObject.PrincipalId;
            this._schemaID = SourceObject.SchemaId;
            this._definition = SourceObject.Definition;
            this._usesAnsiNulls = SourceObject.UsesAnsiNulls;
            this._usesQuotedIdentifier = SourceObject.UsesQuotedIdentifier;
            this._isSchemaBound = SourceObject.IsSchemaBound;
            this._isRecompiled = SourceObject.IsRecompiled;
            this._nullOnNullInput = SourceObject.NullOnNullInput;
            this._executeAsPrincipalID = SourceObject.ExecuteAsPrincipalID;
            this._isUserProcedure = SourceObject.IsUserProcedure;
        }
        
        private SysReplicationFilterProcedure(IDataReader DataReader)
        {
            this.FromDataReader(DataReader);
        }
        
        public override bool FromDataReader(IDataReader dataReader)
        {
            // Setting this._name
            if ((dataReader.IsDBNull(0) == false))
            {
                this._name = dataReader.GetString(0);
            }
            
            // Setting this._objectID
            if ((dataReader.IsDBNull(1) == false))
            {
                this._objectID = dataReader.GetInt32(1);
            }
            
            // Setting this._principalID
            if ((dataReader.IsDBNull(2) == false))
            {
                this._principalID = dataReader.GetInt32(2);
            }
            
            // Setting this._schemaID
            if ((dataReader.IsDBNull(3) == false))
            {
                this._schemaID = dataReader.GetInt32(3);
            }
            
            // Setting this._definition
            if ((dataReader.IsDBNull(4) == false))
            {
                this._definition = dataReader.GetString(4);
            }
            
            // Setting this._usesAnsiNulls
            if ((dataReader.IsDBNull(5) == false))
            {
                this._usesAnsiNulls = dataReader.GetBoolean(5);
            }
            
            // Setting this._usesQuotedIdentifier
            if ((dataReader.IsDBNull(6) == false))
            {
                this._usesQuotedIdentifier = dataReader.GetBoolean(6);
            }
            
            // Setting this._isSchemaBound
            if ((dataReader.IsDBNull(7) == false))
            {
                this._isSchemaBound = dataReader.GetBoolean(7);
            }
            
            // Setting this._isRecompiled
            if ((dataReader.IsDBNull(8) == false))
            {
                this._isRecompiled = dataReader.GetBoolean(8);
            }
            
            // Setting this._nullOnNullInput
            if ((dataReader.IsDBNull(9) == false))
            {
                this._nullOnNullInput = dataReader.GetBoolean(9);
            }
            
            // Setting this._executeAsPrincipalID
            if ((dataReader.IsDBNull(10) == false))
            {
                this._executeAsPrincipalID = dataReader.GetInt32(10);
            }
            
            // Setting this._isUserProcedure
            if ((dataReader.IsDBNull(11) == false))
            {
                this._isUserProcedure = dataReader.GetBoolean(11);
            }
            return !(dataReader.Read());
        }
        
        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysReplicationFilterProcedure))
            {
                differenceFields = null;
                return false;
            }
            SysReplicationFilterProcedure CompareObject = entry as SysReplicationFilterProcedure;
            
            List<SchemaDifferenceField> localDifferences = null;
            Boolean valueToReturn = true;
            if (!(options.IgnoreObjectPrincipals))
            {
                string left = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, this._principalID);
                string right = CompareObject.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, CompareObject._principalID);
                if (!(ComparisonHelper.CompareString(left, right, options.UseCaseSensitiveMatching)))
                {
                    if ((localDifferences == null))
                    {
                        localDifferences = new List<SchemaDifferenceField>();
                    }
                    localDifferences.Add(new SchemaDifferenceField("PrincipalID", "principal_id", left, right, FieldDifferenceType.MainEntry));
                    valueToReturn = false;
                }
            }
            string leftSchemaContainer = Container.GetClassedObjectName(DatabaseObjectClass.Schema, this._schemaID);
            string rightSchemaContainer = CompareObject.Container.GetClassedObjectName(DatabaseObjectClass.Schema, CompareObject._schemaID);
            if (!(ComparisonHelper.CompareString(leftSchemaContainer, rightSchemaContainer, options.UseCaseSensitiveMatching)))
            {
                if ((localDifferences == null))
                {
                    localDifferences = new List<SchemaDifferenceField>();
                }
                localDifferences.Add(new SchemaDifferenceField("SchemaID", "schema_id", leftSchemaContainer, rightSchemaContainer, FieldDifferenceType.MainEntry));
                valueToReturn = false;
            }
            if (ComparisonHelper.CompareText(this._definition, CompareObject._definition, options, false, this, CompareObject))
            {
                if ((localDifferences == null))
                {
                    localDifferences = new List<SchemaDifferenceField>();
                }
                localDifferences.Add(new SchemaDifferenceField("Definition", "definition", this._definition, CompareObject._definition, FieldDifferenceType.MainEntry));
                valueToReturn = false;
            }
            if (!(options.IgnoreAnsiNulls))
            {
                if ((this._usesAnsiNulls != CompareObject._usesAnsiNulls))
                {
                    if ((localDifferences == null))
                    {
                        localDifferences = new List<SchemaDifferenceField>();
                    }
                    localDifferences.Add(new SchemaDifferenceField("UsesAnsiNulls", "uses_ansi_nulls", this._usesAnsiNulls.ToString(), CompareObject._usesAnsiNulls.ToString(), FieldDifferenceType.MainEntry));
                    valueToReturn = false;
                }
            }
            if (!(options.IgnoreQuotedIdentifier))
            {
                if ((this._usesQuotedIdentifier != CompareObject._usesQuotedIdentifier))
                {
                    if ((localDifferences == null))
                    {
                        localDifferences = new List<SchemaDifferenceField>();
                    }
                    localDifferences.Add(new SchemaDifferenceField("UsesQuotedIdentifier", "uses_quoted_identifier", this._usesQuotedIdentifier.ToString(), CompareObject._usesQuotedIdentifier.ToString(), FieldDifferenceType.MainEntry));
                    valueToReturn = false;
                }
            }
            if (!(options.IgnoreSchemaBinding))
            {
                if ((this._isSchemaBound != CompareObject._isSchemaBound))
                {
                    if ((localDifferences == null))
                    {
                        localDifferences = new List<SchemaDifferenceField>();
                    }
                    localDifferences.Add(new SchemaDifferenceField("IsSchemaBound", "is_schema_bound", this._isSchemaBound.ToString(), CompareObject._isSchemaBound.ToString(), FieldDifferenceType.MainEntry));
                    valueToReturn = false;
                }
            }
            if (!(options.IgnoreWithRecompile))
            {
                if ((this._isRecompiled != CompareObject._isRecompiled))
                {
                    if ((localDifferences == null))
                    {
                        localDifferences = new List<SchemaDifferenceField>();
                    }
                    localDifferences.Add(new SchemaDifferenceField("IsRecompiled", "is_recompiled", this._isRecompiled.ToString(), CompareObject._isRecompiled.ToString(), FieldDifferenceType.MainEntry));
                    valueToReturn = false;
                }
            }
            if (!(options.IgnoreNullOnNullInput))
            {
                if ((this._nullOnNullInput != CompareObject._nullOnNullInput))
                {
                    if ((localDifferences == null))
                    {
                        localDifferences = new List<SchemaDifferenceField>();
                    }
                    localDifferences.Add(new SchemaDifferenceField("NullOnNullInput", "null_on_null_input", this._nullOnNullInput.ToString(), CompareObject._nullOnNullInput.ToString(), FieldDifferenceType.MainEntry));
                    valueToReturn = false;
                }
            }
            if (!(options.IgnoreObjectExecuteAsPrincipals))
            {
                string left = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, this._executeAsPrincipalID);
                string right = CompareObject.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, CompareObject._executeAsPrincipalID);
                if (!(ComparisonHelper.CompareString(left, right, options.UseCaseSensitiveMatching)))
                {
                    if ((localDifferences == null))
                    {
                        localDifferences = new List<SchemaDifferenceField>();
                    }
                    localDifferences.Add(new SchemaDifferenceField("ExecuteAsPrincipalID", "execute_as_principal_id", left, right, FieldDifferenceType.MainEntry));
                    valueToReturn = false;
                }
            }
            differenceFields = localDifferences;
            return valueToReturn;
        }

        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> Objects = new List<SysEntry>();
                SysEntry ObjectToAdd;
                ObjectToAdd = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, this._principalID);
                if ((ObjectToAdd != null))
                {
                    Objects.Add(ObjectToAdd);
                }
                ObjectToAdd = Container.GetClassedObject(DatabaseObjectClass.Schema, this._schemaID);
                if ((ObjectToAdd != null))
                {
                    Objects.Add(ObjectToAdd);
                }
                ObjectToAdd = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, this._executeAsPrincipalID);
                if ((ObjectToAdd != null))
                {
                    Objects.Add(ObjectToAdd);
                }
                Objects.AddRange(ReferencedExecutableObjects);
                Objects.AddRange(ProgrammableObjectExtender.ReferencedObjects(this));
                return Objects;
            }
        }
        
        [XmlIgnore()]
        internal override SysEntry ParentObjectInternal
        {
            get
            {
                return Container.GetClassedObject(DatabaseObjectClass.Schema, this._schemaID);
            }
        }
        
        [XmlIgnore()]
        public override int ObjectMajorId
        {
            get
            {
                return this._objectID;
            }
        }
        
        [XmlIgnore()]
        public override int ObjectMinorId
        {
            get
            {
                return 0;
            }
        }
        
        [XmlIgnore()]
        public override string ObjectName
        {
            get
            {
                return this._name;
            }
        }
        
        [XmlIgnore()]
        public override int ParentObjectMajorId
        {
            get
            {
                return 0;
            }
        }
        
        [XmlIgnore()]
        public override int ObjectSchemaId
        {
            get
            {
                return this._schemaID;
            }
        }
        
        [XmlIgnore()]
        public override int ObjectPrincipalId
        {
            get
            {
                return this._principalID;
            }
        }
        
        [XmlIgnore()]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return DatabaseObjectClass.ObjectOrColumn;
            }
        }
        
        [XmlIgnore()]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.ReplicationFilterProcedure;
            }
        }
        
        [XmlIgnore()]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2005;
            }
        }
        
        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return !(ContainsFullTextIndexReference);
        }
        
        [XmlIgnore()]
        public override bool RequiresDependencyChecking
        {
            get
            {
                return true;
            }
        }
        
        [XmlIgnore()]
        public override string RepresentativeNoun
        {
            get
            {
                return "Replication Filter Procedure";
            }
        }
        
        [XmlIgnore()]
        public override string RepresentativePlural
        {
            get
            {
                return "Replication Filter Procedures";
            }
        }
        
        [XmlIgnore()]
        public override System.Drawing.Image Icon
        {
            get
            {
                return global::Garvibex.SchemaEngine.Properties.Resources.SysReplicationFilterProcedure;
            }
        }
        
        [XmlIgnore()]
        public override bool IsComparable
        {
            get
            {
                return this._isUserProcedure;
            }
        }
        
        [XmlIgnore()]
        public override Boolean HasOwner
        {
            get
            {
                return true;
            }
        }
        
        [XmlIgnore()]
        public override Boolean IsSchemaScoped
        {
            get
            {
                return true;
            }
        }
        
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            StringBuilder sqlString = new StringBuilder(128);
            if ((serverVersion == DatabaseServerVersion.SqlServer2000))
            {
                sqlString.Append("SELECT * FROM [sysobjects] ");
                sqlString.Append("WHERE ");
                sqlString.Append("[id] = OBJECT_ID(N\'");
                sqlString.Append(ObjectQualifiedName.EscapeSqlQuotes());
                sqlString.Append("\')");
                sqlString.Append(" AND OBJECTPROPERTY([id], \'IsReplProc\') = 1");
            }
            else
            {
                sqlString.Append("SELECT * FROM [sys].[procedures] ");
                sqlString.Append("WHERE ");
                sqlString.Append("[object_id] = OBJECT_ID(N\'");
                sqlString.Append(ObjectQualifiedName.EscapeSqlQuotes());
                sqlString.Append("\')");
                sqlString.Append(" AND ");
                sqlString.Append("[type] = \'RF\'");
            }
            return sqlString.ToString();
        }

        [XmlIgnore()]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2000;
            }
        }
    }
    
    public sealed class SysReplicationFilterProcedureSynonym : SysReplicationFilterProcedure, IResolvedObject
    {
        private readonly IResolvableObject _resolvableObject;
        
        private readonly SysEntry _baseObject;
        
        public SysReplicationFilterProcedureSynonym(IResolvableObject resolvableObject, SysReplicationFilterProcedure baseObject) : 
                base(baseObject)
        {
            this._baseObject = baseObject;
            this._resolvableObject = resolvableObject;
        }
        
        #region Interface-specific Properties
        [XmlIgnore()]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.ResolvedReplicationFilterProcedure;
            }
        }
        
        [XmlIgnore()]
        public override System.Drawing.Image Icon
        {
            get
            {
                return global::Garvibex.SchemaEngine.Properties.Resources.SysReplicationFilterProcedureSynonym;
            }
        }
        
        [XmlIgnore()]
        public override int ObjectSchemaId
        {
            get
            {
                return ResolvableObject.ObjectSchemaId;
            }
        }
        
        [XmlIgnore()]
        public override int ObjectPrincipalId
        {
            get
            {
                return ResolvableObject.ObjectPrincipalId;
            }
        }
        
        [XmlIgnore()]
        public override string ObjectName
        {
            get
            {
                return ResolvableObject.ObjectName;
            }
        }
        
        [XmlIgnore()]
        public IResolvableObject ResolvableObject
        {
            get
            {
                return _resolvableObject;
            }
        }
        
        [XmlIgnore()]
        public SysEntry BaseObject
        {
            get
            {
                return _baseObject;
            }
        }
        
        [XmlIgnore()]
        public string BaseObjectName
        {
            get
            {
                return ResolvableObject.BaseObjectName;
            }
        }
        #endregion
    }
}
