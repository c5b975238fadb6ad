using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Text;
using System.Xml.Serialization;

using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Interfaces.Extenders;
using Garvibex.SchemaEngine.SchemaElements;

using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    /// <summary>
    /// SysAssemblyScalarFunction object
    /// </summary>
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public class SysAssemblyScalarFunction : SysAssemblyProgrammableObject, IProgrammableObject, ISchemaScopedObject, IEntry, IResolvableTarget, IAssemblyEntry
    {
        #region Private Members

        private string _name = string.Empty;
        private int _objectID;
        private int _principalID;
        private int _schemaID;
        private int _assemblyID;
        private string _assemblyClass = string.Empty;
        private string _assemblyMethod = string.Empty;
        private bool _nullOnNullInput;
        private int _executeAsPrincipalID;

        #endregion

        #region Protected Members

        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor for SysAssemblyScalarFunction
        /// </summary>
        public SysAssemblyScalarFunction()
            : base()
        {
            // Nothing to do here
        }

        /// <summary>
        /// Constructor for SysAssemblyScalarFunction
        /// </summary>
        /// <param name="SourceObject">SysAssemblyScalarFunction object to copy</param>
        public SysAssemblyScalarFunction(SysAssemblyScalarFunction SourceObject)
        {
            Container = SourceObject.Container;

            _name = SourceObject.Name;
            _objectID = SourceObject.ObjectId;
            _principalID = SourceObject.PrincipalId;
            _schemaID = SourceObject.SchemaId;
            _assemblyID = SourceObject.AssemblyId;
            _assemblyClass = SourceObject.AssemblyClass;
            _assemblyMethod = SourceObject.AssemblyMethod;
            _nullOnNullInput = SourceObject.NullOnNullInput;
            _executeAsPrincipalID = SourceObject.ExecuteAsPrincipalId;
        }

        /// <summary>
        /// Selective constructor for SysAssemblyScalarFunction
        /// </summary>
        private SysAssemblyScalarFunction(IDataReader DataReader)
            : base()
        {
            FromDataReader(DataReader);
        }
        #endregion
        #region Public Methods
    
        /// <summary>
        /// Schema-defined parameters
        /// </summary>
        [XmlIgnore]
        public IEnumerable<SysParameter> Parameters
        {
            get
            {
                return Container.GetParametersForObject(this);
            }
        }
    
        /// <summary>
        /// Indicates that an extracted command must include brackets for its parameter list
        /// </summary>
        [XmlIgnore]
        public bool ParameterListRequiresBrackets
        {
            get
            {
                return true;
            }
        }
            /// <summary>
        /// Returns with a resolved object referencing this instance
        /// </summary>
        public IResolvedObject GetResolvedObject(IResolvableObject resolvableObject)
        {
            return new SysAssemblyScalarFunctionSynonym(resolvableObject, this);
        }
        /// <summary>
        /// DataReader deserializer for SysAssemblyScalarFunction
        /// </summary>
        /// <param name="dataReader">IDataReader to deserialize from</param>
        /// <returns>True if more rows are available, false if at the end of the result set</returns>
        public override bool FromDataReader(IDataReader dataReader)
        {

            if (!dataReader.IsDBNull(0))
            {
                _name = dataReader.GetString(0);
            }
        
            if (!dataReader.IsDBNull(1))
            {
                _objectID = dataReader.GetInt32(1);
            }
        
            if (!dataReader.IsDBNull(2))
            {
                _principalID = dataReader.GetInt32(2);
            }
        
            if (!dataReader.IsDBNull(3))
            {
                _schemaID = dataReader.GetInt32(3);
            }
        
            if (!dataReader.IsDBNull(4))
            {
                _assemblyID = dataReader.GetInt32(4);
            }

            if (!dataReader.IsDBNull(5))
            {
                _assemblyClass = dataReader.GetString(5);
            }

            if (!dataReader.IsDBNull(6))
            {
                _assemblyMethod = dataReader.GetString(6);
            }
        
            if (!dataReader.IsDBNull(7))
            {
                _nullOnNullInput = dataReader.GetBoolean(7);
            }
        
            if (!dataReader.IsDBNull(8))
            {
                _executeAsPrincipalID = dataReader.GetInt32(8);
            }
            return !dataReader.Read();
        }
    
        /// <summary>
        /// Object comparison for SysAssemblyScalarFunction
        /// </summary>
        /// <param name="entry">SysAssemblyScalarFunction object to compare to this object</param>
        /// <param name="options">Comparison options that can influence outcomes</param>
        /// <returns>True if no differences are found</returns>
       public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysAssemblyScalarFunction))
            {
                differenceFields = null;
                return false;
            }

            SysAssemblyScalarFunction typedEntry = entry as SysAssemblyScalarFunction;
            List<SchemaDifferenceField> localDifferences = null;
            bool success = true;


            // Assume that comparison positions already controlled
            if (!options.IgnoreObjectPrincipals)
            {
                string principalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
                string entryPrincipalName = typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, typedEntry._principalID);
                if (!ComparisonHelper.CompareString(principalName, entryPrincipalName, options.UseCaseSensitiveMatching))
                {
                    if (localDifferences == null) { localDifferences = new List<SchemaDifferenceField>(); }
                    localDifferences.Add(new SchemaDifferenceField("PrincipalID", "principal_id", principalName, entryPrincipalName, FieldDifferenceType.MainEntry));
                    success = false;
                }
            }
        
            string schemaName = Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);
            string entrySchemaName = typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.Schema, typedEntry._schemaID);
            if (!ComparisonHelper.CompareString(schemaName, entrySchemaName, options.UseCaseSensitiveMatching))
            {
                if (localDifferences == null) { localDifferences = new List<SchemaDifferenceField>(); }
                localDifferences.Add(new SchemaDifferenceField("SchemaID", "schema_id", schemaName, entrySchemaName, FieldDifferenceType.MainEntry));
                success = false;
            }
        
            string assemblyName = Container.GetClassedObjectName(DatabaseObjectClass.Assembly, _assemblyID);
            string entryAssemblyName = typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.Assembly, typedEntry._assemblyID);
            if (!ComparisonHelper.CompareString(assemblyName, entryAssemblyName, options.UseCaseSensitiveMatching))
            {
                if (localDifferences == null) { localDifferences = new List<SchemaDifferenceField>(); }
                localDifferences.Add(new SchemaDifferenceField("AssemblyID", "assembly_id", assemblyName, entryAssemblyName, FieldDifferenceType.MainEntry));
                success = false;
            }

            if (!ComparisonHelper.CompareString(this._assemblyClass, typedEntry._assemblyClass, options.UseCaseSensitiveMatching))
            {
                if (localDifferences == null) { localDifferences = new List<SchemaDifferenceField>(); }
                localDifferences.Add(new SchemaDifferenceField("AssemblyClass", "assembly_class", this._assemblyClass, typedEntry._assemblyClass, FieldDifferenceType.MainEntry));
                success = false;
            }

            if (!ComparisonHelper.CompareString(this._assemblyMethod, typedEntry._assemblyMethod, options.UseCaseSensitiveMatching))
            {
                if (localDifferences == null) { localDifferences = new List<SchemaDifferenceField>(); }
                localDifferences.Add(new SchemaDifferenceField("AssemblyMethod", "assembly_method", this._assemblyMethod, typedEntry._assemblyMethod, FieldDifferenceType.MainEntry));
                success = false;
            }

            if (!options.IgnoreNullOnNullInput)
            {
                if (this._nullOnNullInput != typedEntry._nullOnNullInput)
                {
                    if (localDifferences == null) { localDifferences = new List<SchemaDifferenceField>(); }
                    localDifferences.Add(new SchemaDifferenceField("NullOnNullInput", "null_on_null_input", this._nullOnNullInput.ToString(), typedEntry._nullOnNullInput.ToString(), FieldDifferenceType.MainEntry));
                    success = false;
                }
            }
        
            // Assume that comparison positions already controlled
            if (!options.IgnoreObjectExecuteAsPrincipals)
            {
                string executeAsPrincipalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
                string entryExecuteAsPrincipalName = typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, typedEntry._executeAsPrincipalID);
                if (!ComparisonHelper.CompareString(executeAsPrincipalName, entryExecuteAsPrincipalName, options.UseCaseSensitiveMatching))
                {
                    if (localDifferences == null) { localDifferences = new List<SchemaDifferenceField>(); }
                    localDifferences.Add(new SchemaDifferenceField("ExecuteAsPrincipalID", "execute_as_principal_id", executeAsPrincipalName, entryExecuteAsPrincipalName, FieldDifferenceType.MainEntry));
                    success = false;
                }
            }
        
        
            differenceFields = localDifferences;
            return success;
        }
        /// <summary>
        /// Returns with the SysAssemblyScalarFunction object was modeled from
        /// </summary>
        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> returnValue = new List<SysEntry>();
            
                SysEntry referencedObject;
            
                referencedObject = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
                if (referencedObject != null)
                {
                    returnValue.Add(referencedObject);
                }
            
                referencedObject = Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
                if (referencedObject != null)
                {
                    returnValue.Add(referencedObject);
                }
            
                referencedObject = Container.GetClassedObject(DatabaseObjectClass.Assembly, _assemblyID);
                if (referencedObject != null)
                {
                    returnValue.Add(referencedObject);
                }
                
                referencedObject = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
                if (referencedObject != null)
                {
                    returnValue.Add(referencedObject);
                }
                returnValue.AddRange(ProgrammableObjectExtender.ReferencedObjects(this));
                return returnValue;
            }
        }
    
        /// <summary>
        /// Retrieves the parent object for server access checks
        /// </summary>
        [XmlIgnore]
        internal override SchemaEngine.SchemaElements.SysEntry ParentObjectInternal
        {
            get
            {
            
                return Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
            }
        }
        /// <summary>
        /// Returns with the SysAssemblyScalarFunction object's index
        /// </summary>
        [XmlIgnore]
        public override int ObjectMajorId
        {
            get
            {
                return _objectID;
            }
        }
    
        [XmlIgnore]
        public override int ObjectMinorId
        {
            get
            {
                return 0;
            }
        }
    
        /// <summary>
        /// Returns with the SysAssemblyScalarFunction object's name
        /// </summary>
        [XmlIgnore]
        public override string ObjectName
        {
            get
            {
                return _name;
            }
        }
    
        /// <summary>
        /// Returns the parent object id for the SysAssemblyScalarFunction
        /// </summary>
        [XmlIgnore]
        public override int ParentObjectMajorId
        {
            get
            {
                return (int)0;
            }
        }
    
        /// <summary>
        /// Returns the schema object id for the SysAssemblyScalarFunction
        /// </summary>
        [XmlIgnore]
        public override int ObjectSchemaId
        {
            get
            {
                return _schemaID;
            }
        }
    
        /// <summary>
        /// Returns the owner object id for the SysAssemblyScalarFunction
        /// </summary>
        [XmlIgnore]
        public override int ObjectPrincipalId
        {
            get
            {
                return _principalID;
            }
        }
    
    
        /// <summary>
        /// Provides the object class for the SysAssemblyScalarFunction object (used for securables)
        /// </summary>
        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return DatabaseObjectClass.ObjectOrColumn;
            }
        }
    
        /// <summary>
        /// Provides the object sub class for the SysAssemblyScalarFunction object (used for securables)
        /// </summary>
        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.AssemblyScalarFunction;
            }
        }
    
    
        /// <summary>
        /// Retrieves the minimum backwards compatibility level CLR for this particular object class
        /// </summary>
        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2005;
            }
        }
    
        /// <summary>
        /// Retrieves whether data transfer can occur for this object
        /// </summary>
        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return true;
        }
    
        /// <summary>
        /// Retrieves whether the object has dependencies that should be determined to add or drop it, even when no references are detected in actual metadata during comparison
        /// </summary>
        [XmlIgnore]
        public override bool RequiresDependencyChecking
        {
            get
            {
                return false;
            }
        }
    
        /// <summary>
        /// Retrieve a human-readable string representing this object type
        /// </summary>
        [XmlIgnore]
        public override string RepresentativeNoun
        {
            get
            {
                return "Assembly Scalar Function";
            }
        }
    
        /// <summary>
        /// Retrieve a human-readable plural-form string representing this object type
        /// </summary>
        [XmlIgnore]
        public override string RepresentativePlural
        {
            get
            {
                return "Assembly Scalar Functions";
            }
        }
    
        /// <summary>
        /// Retrieves the icon for this object type
        /// </summary>
        [XmlIgnore]
        public override Image Icon
        {
            get
            {
                return Properties.Resources.SysAssemblyScalarFunction;
            }
        }
    
        /// <summary>
        /// Retrieve wheter this object is comparable using specific comparison rules
        /// </summary>
        [XmlIgnore]
        public override bool IsComparable
        {
            get
            {
                return true;
            }
        }
    
        /// <summary>
        /// Retrieve wheter this object should receive priority for differences
        /// </summary>
        [XmlIgnore]
        public override bool HasOwner
        {
        
            get
            {
                return true;
            }
        }
    
    
        /// <summary>
        /// Retrieve whether this object is schema scoped
        /// </summary>
        [XmlIgnore]
        public override bool IsSchemaScoped
        {
            get
            {
                return true;
            }
        }
    
    
        /// <summary>
        /// Scripts this SysAssemblyScalarFunction object
        /// </summary>
        /// <param name="generationType">Whether the object is being scripted for preceding a container create or refresh, or being scripted after the container has been created for post-creation objects and refreshes that include deltas</param>
        /// <param name="options">Generation options</param>
        /// <param name="serverVersion">Enumerated server version</param>
        /// <returns>Script storage holding the generated statement</returns>
        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (options == null)
            {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }
            StringBuilder sqlBuilder = new StringBuilder(256);
            List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);
        
            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    sqlBuilder.Append("DROP FUNCTION ");
                    sqlBuilder.Append(this.ObjectQualifiedName);
                
                    break;
            
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    sqlBuilder.Append("CREATE FUNCTION ");
                    sqlBuilder.AppendLine(this.ObjectQualifiedName);
                
                    SysParameter returnParameter = null;

                    List<SysParameter> parameters = new List<SysParameter>(Parameters);

                    if (parameters.Count > 0)
                    {
                        bool isFirstParameter = true;
                        foreach (SysParameter parameter in parameters)
                        {
                            if (parameter.ParameterID != 0)
                            {
                                if (isFirstParameter)
                                {
                                    isFirstParameter = false;
                                    sqlBuilder.Append(" (");

                                }
                                else
                                {
                                    sqlBuilder.AppendLine(",");
                                    sqlBuilder.Append("  ");
                                }
                                sqlBuilder.Append(parameter.Name);
                                sqlBuilder.Append(" ");
                                sqlBuilder.Append(parameter.DescribeDataType(options, false, serverVersion, warnings));
                            }
                            else
                            {
                                returnParameter = parameter;
                            }
                        }
                        sqlBuilder.AppendLine(isFirstParameter ? " ()" : ")");
                    }

                    if (returnParameter != null)
                    {
                        sqlBuilder.Append("RETURNS ");
                        sqlBuilder.AppendLine(returnParameter.DescribeDataType(options, true, serverVersion, warnings));
                    }

                    SysEntry assemblyObject = Container.GetClassedObject(DatabaseObjectClass.Assembly, this._assemblyID);
                    if (assemblyObject is SysAssembly)
                    {
                        SysAssembly assembly = assemblyObject as SysAssembly;
                        
                        sqlBuilder.Append("AS EXTERNAL NAME ");
                        sqlBuilder.Append(assembly.Name.DelimitSqlIdentifier());
                        sqlBuilder.Append(".");
                        sqlBuilder.Append(this._assemblyClass.DelimitSqlIdentifier());
                        sqlBuilder.Append(".");
                        sqlBuilder.Append(this._assemblyMethod.DelimitSqlIdentifier());
                    }
                                
                    break;
            }
            return new ScriptStorage(new string[] { sqlBuilder.ToString() }, warnings, this, serverVersion, generationType);
        }
    
        /// <summary>
        /// Returns the SQL statement required to determine whether an object described by this 
        /// schema entry exists on the designated server (addresses by extracted object name, not description)
        /// </summary>
        /// <param name="serverVersion">Enumerated server version</param>
        /// <returns>String containing the SQL</returns>
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            StringBuilder normalSQL = new StringBuilder(128);
        
            normalSQL.Append("SELECT * FROM [sys].[objects] ");
            normalSQL.Append("WHERE ");
        
            normalSQL.Append("[object_id] = OBJECT_ID(N'");
            normalSQL.Append(this.ObjectQualifiedName.EscapeSqlQuotes());
            normalSQL.Append("')");
        
            normalSQL.Append(" AND ");
        
            normalSQL.Append("[type] = 'FS'");
        
            return normalSQL.ToString();
        }
    
        /// <summary>
        /// Provides the backwards compatibility level for this assembly
        /// </summary>
        /// <returns>Object compatibility level</returns>
        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2005;
            }
        }
    
        /// <summary>
        /// Provides whether this assembly can be created on Microsoft Azure Databases
        /// </summary>
        public override bool IsSupportedOnAzure
        {
            get
            {
                return false;
            }
        }
        #region Public Properties
    
        public override string Name
        {
            get { return _name; }
            set { _name = value; }
        }
    
        public override int ObjectId
        {
            get { return _objectID; }
            set { _objectID = value; }
        }
    
        public override int PrincipalId
        {
            get { return _principalID; }
            set { _principalID = value; }
        }
    
        public override int SchemaId
        {
            get { return _schemaID; }
            set { _schemaID = value; }
        }
    
        public override int AssemblyId
        {
            get { return _assemblyID; }
            set { _assemblyID = value; }
        }
    
        public override string AssemblyClass
        {
            get { return _assemblyClass; }
            set { _assemblyClass = value; }
        }
    
        public override string AssemblyMethod
        {
            get { return _assemblyMethod; }
            set { _assemblyMethod = value; }
        }
    
        public override bool NullOnNullInput
        {
            get { return _nullOnNullInput; }
            set { _nullOnNullInput = value; }
        }
    
        public override int ExecuteAsPrincipalId
        {
            get { return _executeAsPrincipalID; }
            set { _executeAsPrincipalID = value; }
        }
        #endregion
    
        #region SubObject Accessors
    
        #endregion
    
        #endregion
        #region Internal Methods
        #endregion
    }
}
