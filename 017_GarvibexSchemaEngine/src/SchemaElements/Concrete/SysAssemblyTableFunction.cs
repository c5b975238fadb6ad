using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Text;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Interfaces.Extenders;
using GarbeNix.Common.Sql;
using XmlIgnoreSerialization = System.Xml.Serialization.XmlIgnoreAttribute;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    /// <summary>
    /// sys.assembly_table_functions (SQL Server 2005)
    /// </summary>
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public class SysAssemblyTableFunction : SysAssemblyProgrammableObject, ITabularObject, IProgrammableObject, IResolvableTarget
    {
        private int _objectID;
        private int _principalID;
        private int _schemaID;
        private int _assemblyID;
        private bool _nullOnNullInput;
        private int _executeAsPrincipalID;
        private string _name = string.Empty;
        private string _assemblyClass = string.Empty;
        private string _assemblyMethod = string.Empty;
        private List<SysAssemblyTableFunctionOrderColumn> _assemblyTableFunctionOrderColumns = new List<SysAssemblyTableFunctionOrderColumn>();

        /// <summary>
        /// Creates a blank object
        /// </summary>
        public SysAssemblyTableFunction()
        {
        }

        /// <summary>
        /// Creates a copy of the object
        /// </summary>
        public SysAssemblyTableFunction(SysAssemblyTableFunction SourceObject)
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

            for (var k = 0; k < SourceObject.AssemblyTableFunctionOrderColumns.Count; k++)
            {
                _assemblyTableFunctionOrderColumns.Add(new SysAssemblyTableFunctionOrderColumn(SourceObject.AssemblyTableFunctionOrderColumns[k]));
            }
        }

        /// <summary>
        /// Instantiates a new SysAssemblyTableFunction from an <see cref="IDataReader"/> result set.  This should be built from a datareader result set that reads data from sys.assembly_table_functions.  The datareader may contain additional fields, these will be ignored.
        /// </summary>
        private SysAssemblyTableFunction(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        /// <summary>
        /// Instantiates a new SysAssemblyTableFunction from an <see cref="IDataReader"/> result set.  This should be built from a datareader result set that reads data from sys.assembly_table_functions.  The datareader may contain additional fields, these will be ignored.
        /// </summary>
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

            // This refers to the (optional) table sys.assembly_table_function_order_columns
            var tempCol = new SysAssemblyTableFunctionOrderColumn();
            tempCol.FromDataReader(dataReader);
            if (tempCol.IsValid) _assemblyTableFunctionOrderColumns.Add(tempCol);

            var objId = dataReader.GetInt32(1);

            while (dataReader.Read())
            {
                if (dataReader.GetInt32(1) != objId)
                {
                    return false;
                }

                tempCol = new SysAssemblyTableFunctionOrderColumn();
                tempCol.FromDataReader(dataReader);
                if (tempCol.IsValid) _assemblyTableFunctionOrderColumns.Add(tempCol);
            }
            return true;
        }

        /// <summary>
        /// Compares an entry against this object
        /// </summary>
        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if(!(entry is SysAssemblyTableFunction))
            {
                differenceFields = null;
                return false;
            }

            var typedCompareTo = entry as SysAssemblyTableFunction;

            List<SchemaDifferenceField> fields = null;
            var same = true;
            if(!options.IgnoreObjectPrincipals)
            {
                var thisPrincipal = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
                var themPrincipal = typedCompareTo.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, typedCompareTo._principalID);
                if(!ComparisonHelper.CompareString(thisPrincipal, themPrincipal, options.UseCaseSensitiveMatching))
                {
                    if(fields == null)
                    {
                        fields = new List<SchemaDifferenceField>();
                    }

                    fields.Add(new SchemaDifferenceField("PrincipalID", "principal_id", thisPrincipal, themPrincipal, FieldDifferenceType.MainEntry));
                    same = false;
                }
            }

            var thisSchema = Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);
            var themSchema = typedCompareTo.Container.GetClassedObjectName(DatabaseObjectClass.Schema, typedCompareTo._schemaID);
            if(!ComparisonHelper.CompareString(thisSchema, themSchema, options.UseCaseSensitiveMatching))
            {
                if(fields == null)
                {
                    fields = new List<SchemaDifferenceField>();
                }

                fields.Add(new SchemaDifferenceField("SchemaID", "schema_id", thisSchema, themSchema, FieldDifferenceType.MainEntry));
                same = false;
            }

            var thisAssembly = Container.GetClassedObjectName(DatabaseObjectClass.Assembly, _assemblyID);
            var themAssembly = typedCompareTo.Container.GetClassedObjectName(DatabaseObjectClass.Assembly, typedCompareTo._assemblyID);
            if(!ComparisonHelper.CompareString(thisAssembly, themAssembly, options.UseCaseSensitiveMatching))
            {
                if(fields == null)
                {
                    fields = new List<SchemaDifferenceField>();
                }

                fields.Add(new SchemaDifferenceField("AssemblyID", "assembly_id", thisAssembly, themAssembly, FieldDifferenceType.MainEntry));
                same = false;
            }

            if(!ComparisonHelper.CompareString(_assemblyClass, typedCompareTo._assemblyClass, options.UseCaseSensitiveMatching))
            {
                if(fields == null)
                {
                    fields = new List<SchemaDifferenceField>();
                }

                fields.Add(new SchemaDifferenceField("AssemblyClass", "assembly_class", _assemblyClass, typedCompareTo._assemblyClass, FieldDifferenceType.MainEntry));
                same = false;
            }

            if(!ComparisonHelper.CompareString(_assemblyMethod, typedCompareTo._assemblyMethod, options.UseCaseSensitiveMatching))
            {
                if(fields == null)
                {
                    fields = new List<SchemaDifferenceField>();
                }

                fields.Add(new SchemaDifferenceField("AssemblyMethod", "assembly_method", _assemblyMethod, typedCompareTo._assemblyMethod, FieldDifferenceType.MainEntry));
                same = false;
            }

            if(!options.IgnoreNullOnNullInput && _nullOnNullInput != typedCompareTo._nullOnNullInput)
            {
                if(fields == null)
                {
                    fields = new List<SchemaDifferenceField>();
                }

                fields.Add(new SchemaDifferenceField("NullOnNullInput", "null_on_null_input", _nullOnNullInput.ToString(), typedCompareTo._nullOnNullInput.ToString(), FieldDifferenceType.MainEntry));
                same = false;
            }

            if(!options.IgnoreObjectExecuteAsPrincipals)
            {
                var thisExecuteAsPrincipal = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
                var themExecuteAsPrincipal = typedCompareTo.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, typedCompareTo._executeAsPrincipalID);
                if(!ComparisonHelper.CompareString(thisExecuteAsPrincipal, themExecuteAsPrincipal, options.UseCaseSensitiveMatching))
                {
                    if(fields == null)
                    {
                        fields = new List<SchemaDifferenceField>();
                    }

                    fields.Add(new SchemaDifferenceField("ExecuteAsPrincipalID", "execute_as_principal_id", thisExecuteAsPrincipal, themExecuteAsPrincipal, FieldDifferenceType.MainEntry));
                    same = false;
                }
            }

            if(_assemblyTableFunctionOrderColumns.Count != typedCompareTo._assemblyTableFunctionOrderColumns.Count)
            {
                if(fields == null)
                {
                    fields = new List<SchemaDifferenceField>();
                }

                fields.Add(new SchemaDifferenceField("OrderColumn Count", "OrderColumn Count", _assemblyTableFunctionOrderColumns.Count.ToString(), typedCompareTo._assemblyTableFunctionOrderColumns.Count.ToString(), FieldDifferenceType.SubEntryCount));
                same = false;
            }
            else
            {
                _assemblyTableFunctionOrderColumns.Sort();
                typedCompareTo._assemblyTableFunctionOrderColumns.Sort();
                for(var k = 0; k < _assemblyTableFunctionOrderColumns.Count; k++)
                {
                    var mine = _assemblyTableFunctionOrderColumns[k];
                    var theirs = typedCompareTo._assemblyTableFunctionOrderColumns[k];

                    var thisColumnName = Container.GetColumnName(_objectID, mine.ColumnID);
                    var thatColumnName = typedCompareTo.Container.GetColumnName(typedCompareTo._objectID, theirs.ColumnID);
                    if(!ComparisonHelper.CompareString(thisColumnName, thatColumnName, options.UseCaseSensitiveMatching))
                    {
                        if(fields == null)
                        {
                            fields = new List<SchemaDifferenceField>();
                        }

                        fields.Add(new SchemaDifferenceField("ColumnID (SubObject " + k + ")", "column_id (SubObject " + k + ")", thisColumnName, thatColumnName, FieldDifferenceType.SubEntry));
                        same = false;
                    }
                    if(mine.IsDescending != theirs.IsDescending)
                    {
                        if(fields == null)
                        {
                            fields = new List<SchemaDifferenceField>();
                        }

                        fields.Add(new SchemaDifferenceField("IsDescending (SubObject " + k + ")", "is_descending (SubObject " + k + ")", mine.IsDescending.ToString(), theirs.IsDescending.ToString(), FieldDifferenceType.SubEntry));
                        same = false;
                    }
                    
                }
            }

            differenceFields = fields;
            return same;
        }

        [XmlIgnoreSerialization]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                var referencedObjects = new List<SysEntry>();
               var referencedObject =  Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
                if(referencedObject != null) referencedObjects.Add(referencedObject);

              referencedObject =  Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
                if(referencedObject != null) referencedObjects.Add(referencedObject);

                 referencedObject = Container.GetClassedObject(DatabaseObjectClass.Assembly, _assemblyID);
                if(referencedObject != null) referencedObjects.Add(referencedObject);
                
                referencedObject = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
                if(referencedObject != null) referencedObjects.Add(referencedObject);

                referencedObjects.AddRange(TabularObjectExtender.ReferencedObjects(this));
                referencedObjects.AddRange(ProgrammableObjectExtender.ReferencedObjects(this));

                return referencedObjects;
            }
        }

        [XmlIgnoreSerialization]
        internal override SysEntry ParentObjectInternal
        {
            get
            {
                return Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
            }
        }

        [XmlIgnoreSerialization]
        public override int ObjectMajorId
        {
            get
            {
                return _objectID;
            }
        }

        [XmlIgnoreSerialization]
        public override int ObjectMinorId
        {
            get
            {
                return 0;
            }
        }

        [XmlIgnoreSerialization]
        public override string ObjectName
        {
            get
            {
                return _name;
            }
        }

        [XmlIgnoreSerialization]
        public override int ParentObjectMajorId
        {
            get
            {
                return 0;
            }
        }

        [XmlIgnoreSerialization]
        public override int ObjectSchemaId
        {
            get
            {
                return _schemaID;
            }
        }

        [XmlIgnoreSerialization]
        public override int ObjectPrincipalId
        {
            get
            {
                return _principalID;
            }
        }

        [XmlIgnoreSerialization]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return DatabaseObjectClass.ObjectOrColumn;
            }
        }

        [XmlIgnoreSerialization]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.AssemblyTableFunction;
            }
        }

        /// <summary>
        /// Lowest version of SQL Server that supports this type of object
        /// </summary>
        [XmlIgnoreSerialization]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2005;
            }
        }

        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return true;
        }

        [XmlIgnoreSerialization]
        public override bool RequiresDependencyChecking
        {
            get
            {
                return false;
            }
        }

        [XmlIgnoreSerialization]
        public override string RepresentativeNoun
        {
            get
            {
                return "Assembly Table Function";
            }
        }

        [XmlIgnoreSerialization]
        public override string RepresentativePlural
        {
            get
            {
                return "Assembly Table Functions";
            }
        }

        /// <summary>
        /// The icon image representative of an object
        /// </summary>
        [XmlIgnoreSerialization]
        public override System.Drawing.Image Icon
        {
            get
            {
                return Properties.Resources.SysAssemblyTableFunction;
            }
        }

        [XmlIgnoreSerialization]
        public override bool IsComparable
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// If true will have an owner that is another Entry object, can be retrieved with ParentObject property
        /// </summary>
        [XmlIgnoreSerialization]
        public override bool HasOwner
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// If true the entry has a scoping schema
        /// </summary>
        [XmlIgnoreSerialization]
        public override bool IsSchemaScoped
        {
            get
            {
                return true;
            }
        }

        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if(options == null) throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            var sb = new StringBuilder(256);
            var warnings = new List<ScriptGenerationWarning>(0);
            switch(generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    sb.Append("DROP FUNCTION ");
                    sb.Append(ObjectSchemaName.DelimitSqlIdentifier());
                    sb.Append(".");
                    sb.Append(_name.DelimitSqlIdentifier());
                    break;
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    sb.Append("CREATE FUNCTION ");
                    sb.Append(ObjectSchemaName.DelimitSqlIdentifier());
                    sb.Append(".");
                    sb.Append(_name.DelimitSqlIdentifier());

	                var isFirstParameter = true;
                    var parameterList = new List<SysParameter>(Parameters);
                    if(parameterList.Count > 0)
                    {
                        sb.AppendLine();
                        foreach(var parameter in parameterList)
                        {
                            if(isFirstParameter)
                            {
                                isFirstParameter = false;
                                sb.Append(" (");
                            }
                            else
                            {
                                sb.AppendLine(",");
                                sb.Append("  ");
                            }

                            sb.Append(parameter.Name);
                            sb.Append(" ");
                            sb.Append(parameter.DescribeDataType(options, false, serverVersion, warnings));
                        }
                        sb.AppendLine(")");
                    }
                    else
                    {
                        sb.AppendLine(" ()");
                    }

                    sb.AppendLine("RETURNS TABLE (");
                    isFirstParameter = true;
                    foreach(var column in Columns)
                    {
                        if(!isFirstParameter)
                        {
                            sb.AppendLine(",");
                        }

                        isFirstParameter = false;

                        sb.Append("  ");
                        sb.Append(column.Name.DelimitSqlIdentifier());
                        sb.Append(" ");
                    	bool isNullable;
						sb.Append(column.DescribeDataType(options, serverVersion, warnings, true, false, false, false, false, false, out isNullable));
                    }
                    
                    sb.AppendLine(string.Empty);
                    sb.AppendLine(")");

                    if (_assemblyTableFunctionOrderColumns.Count > 0 && serverVersion.IsLowerThan(DatabaseServerVersion.SqlServer2008))
                        warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, String.Format(CultureInfo.CurrentCulture, Properties.Strings.SysAssemblyTableFunction_Ordering_columns_for_CLR_table_valued_functions_only_supported_in_SQL_Server_2008_or_higher__Ordering_clause_will_not_be_specified_for_CLR_table_valued_function__0__, ObjectDesriptiveName), this));

                    if(_nullOnNullInput || _executeAsPrincipalID > 0 || _executeAsPrincipalID == -2 || ((_assemblyTableFunctionOrderColumns.Count > 0) && serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2008)))
                    {
                       sb.Append("WITH ");
                       var isFirst = true;
                       if(_nullOnNullInput)
                        {
                           sb.Append("RETURNS NULL ON NULL INPUT");
                           isFirst = false;
                        }
                        
                        if (_assemblyTableFunctionOrderColumns.Count > 0 && serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2008))
                        {
                            if(!isFirst)
                            {
                                sb.Append(", ");
                            }
                            sb.Append("ORDER (");
                            _assemblyTableFunctionOrderColumns.Sort();
                            bool isFirstColumn = true;
                            foreach (var column in _assemblyTableFunctionOrderColumns)
                            {
                                var columnName = Container.GetColumnName(_objectID, column.ColumnID);
                                if (!String.IsNullOrEmpty(columnName))
                                {
                                    if (!isFirstColumn)
                                        sb.Append(", ");
                                    isFirstColumn = false;
                                    sb.Append(columnName.DelimitSqlIdentifier());
                                    sb.Append(column.IsDescending ? " DESC" : " ASC");
                                }
                            }
                            sb.Append(")");
                            isFirst = false;
                        }
                        if(_executeAsPrincipalID > 0)
                        {
                            var executeAsPrincipal = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
                            if(executeAsPrincipal is SysDatabasePrincipal)
                            {
                                var typedPrincipal = executeAsPrincipal as SysDatabasePrincipal;
                                if(!isFirst)
                                {
                                    sb.Append(", ");
                                }
                                sb.Append("EXECUTE AS ");
                                sb.Append(typedPrincipal.Name.DelimitSqlIdentifier());
                            }
                        }
                        else if(_executeAsPrincipalID == -2)
                        {
                            if(!isFirst)
                            {
                                sb.Append(", ");
                            }
                            sb.Append("EXECUTE AS OWNER");
                        }
                        sb.AppendLine();

                    }

                    var assembly = Container.GetClassedObject(DatabaseObjectClass.Assembly, _assemblyID);
                    if(assembly is SysAssembly)
                    {
                        var typedAssembly = assembly as SysAssembly;
                        sb.Append("AS EXTERNAL NAME ");
                        sb.Append(typedAssembly.Name.DelimitSqlIdentifier());
                        sb.Append(".");
                        sb.Append(_assemblyClass.DelimitSqlIdentifier());
                        sb.Append(".");
                        sb.Append(_assemblyMethod.DelimitSqlIdentifier());
                    }

                    break;
            }

            return new ScriptStorage(new[]{sb.ToString()}, warnings, this, serverVersion, generationType );
        }

        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            var sb = new StringBuilder(128);
                        sb.Append("SELECT * FROM [sys].[objects] ");
                        sb.Append("WHERE ");

            sb.Append("[object_id] = OBJECT_ID(N'");
            sb.Append(ObjectQualifiedName.EscapeSqlQuotes());
            sb.Append("')");
            sb.Append(" AND ");
            sb.Append("[type] = 'FT'");
            return sb.ToString();
        }

        /// <summary>
        /// Name of the object
        /// </summary>
        public override string Name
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
        public override int ObjectId
        {
            get
            {
                return _objectID;
            }
            set
            {
                _objectID = value;
            }
        }

        /// <summary>
        /// Database principal associated with the object
        /// </summary>
        public override int PrincipalId
        {
            get
            {
                return _principalID;
            }
            set
            {
                _principalID = value;
            }
        }

        /// <summary>
        /// Schema ID of the parent schema
        /// </summary>
        public override int SchemaId
        {
            get
            {
                return _schemaID;
            }
            set
            {
                _schemaID = value;
            }
        }

        /// <summary>
        /// Database assembly ID of the assembly that holds the code definition
        /// </summary>
        public override int AssemblyId
        {
            get
            {
                return _assemblyID;
            }
            set
            {
                _assemblyID = value;
            }
        }

        /// <summary>
        /// Name of the class within the assembly code
        /// </summary>
        public override string AssemblyClass
        {
            get
            {
                return _assemblyClass;
            }
            set
            {
                _assemblyClass = value;
            }
        }

        /// <summary>
        /// Name of the method within the assembly code class
        /// </summary>
        public override string AssemblyMethod
        {
            get
            {
                return _assemblyMethod;
            }
            set
            {
                _assemblyMethod = value;
            }
        }

        /// <summary>
        /// Indicates whether execution of the function's logic can be skipped and a null value returned when one or more of the function's arguments is set to null
        /// </summary>
        public override bool NullOnNullInput
        {
            get
            {
                return _nullOnNullInput;
            }
            set
            {
                _nullOnNullInput = value;
            }
        }

        /// <summary>
        ///  Database principal ID or execution context — or — OWNER / SELF / CALLER to designate execution context of another principal ID / owner.  Possible values: -2 = OWNER, -1 = SELF, 0 = CALLER, >0 = specific principal ID 
        /// </summary>
        public override int ExecuteAsPrincipalId
        {
            get
            {
                return _executeAsPrincipalID;
            }
            set
            {
                _executeAsPrincipalID = value;
            }
        }

        /// <summary>
        /// Column used for creating a sorted index column store
        /// </summary>
        public System.Collections.Generic.List<SysAssemblyTableFunctionOrderColumn> AssemblyTableFunctionOrderColumns
        {
            get
            {
                return _assemblyTableFunctionOrderColumns;
            }
            set
            {
                _assemblyTableFunctionOrderColumns = value;
            }
        }

        /// <summary>
        /// Columns returned by the function
        /// </summary>
        [XmlIgnoreSerialization]
        public IEnumerable<SysColumn> Columns
        {
            get
            {
                return Container.GetColumnsForObject((SysEntry)this);
            }
        }

        /// <summary>
        /// Parameters of the function
        /// </summary>
        [XmlIgnoreSerialization]
        public IEnumerable<SysParameter> Parameters
        {
            get
            {
                return Container.GetParametersForObject(this);
            }
        }

        [XmlIgnoreSerialization]
        public bool ParameterListRequiresBrackets
        {
            get
            {
                return true;
            }
        }

        public IResolvedObject GetResolvedObject(IResolvableObject resolvableObject)
        {
            return new SysAssemblyTableFunctionSynonym(resolvableObject, this);
        }

        /// <summary>
        /// Gets/sets the SQL version at which point the object was first made available
        /// </summary>
        [XmlIgnoreSerialization]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2005;
            }
        }

        /// <summary>
        /// Returns true if the object is supported on Windows Azure SQL Databases.
        /// </summary>
        public override bool IsSupportedOnAzure
        {
            get
            {
                return false;
            }
        }
    }
}
