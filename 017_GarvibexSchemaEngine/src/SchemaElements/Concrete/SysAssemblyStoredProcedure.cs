using System;
using System.Collections.Generic;
using System.Drawing;
using System.CodeDom.Compiler;
using System.Text;
using System.Data;
using GarbeNix.Common.Sql;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Properties;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Interfaces.Extenders;
using Garvibex.SchemaEngine.Enumerations;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{

	[GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public class SysAssemblyStoredProcedure: SysAssemblyProgrammableObject, IProgrammableObject
	{
		private string _name = string.Empty;
		private int _objectID = 0;
		private int _principalID = 0;
		private int _schemaID = 0;
		private int _assemblyID = 0;
		private string _assemblyClass = string.Empty;
		private string _assemblyMethod = string.Empty;
		private bool _nullOnNullInput = false;
		private int _executeAsPrincipalID = 0;

		[XmlIgnore]
		public IEnumerable<SysParameter> Parameters
		{
			get
			{
				return Container.GetParametersForObject(this);
			}
		}

		[XmlIgnore]
		public bool ParameterListRequiresBrackets
		{
			get
			{
				return false;
			}
		}


		public IResolvedObject GetResolvedObject(IResolvableObject resolvableObject)
		{
			return new SysAssemblyStoredProcedureSynonym(resolvableObject, this);
		}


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

	
		public SysAssemblyStoredProcedure()
		{
			// empty constructor
		}
		
		public SysAssemblyStoredProcedure(SysAssemblyStoredProcedure SourceObject)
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
		
		private SysAssemblyStoredProcedure(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}
		
		
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!(dataReader.IsDBNull(0)))
			{
				_name = dataReader.GetString(0);
			}
			if (!(dataReader.IsDBNull(1)))
			{
				_objectID = dataReader.GetInt32(1);
			}
			if (!(dataReader.IsDBNull(2)))
			{
				_principalID = dataReader.GetInt32(2);
			}
			if (!(dataReader.IsDBNull(3)))
			{
				_schemaID = dataReader.GetInt32(3);
			}
			if (!(dataReader.IsDBNull(4)))
			{
				_assemblyID = dataReader.GetInt32(4);
			}
			if (!(dataReader.IsDBNull(5)))
			{
				_assemblyClass = dataReader.GetString(5);
			}
			if (!(dataReader.IsDBNull(6)))
			{
				_assemblyMethod = dataReader.GetString(6);
			}
			if (!(dataReader.IsDBNull(7)))
			{
				_nullOnNullInput = dataReader.GetBoolean(7);
			}
			if (!(dataReader.IsDBNull(8)))
			{
				_executeAsPrincipalID = dataReader.GetInt32(8);
			}
			return (!dataReader.Read());
		}
		
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysAssemblyStoredProcedure))
			{
				differenceFields = null;
				return false;
			}

			
			SysAssemblyStoredProcedure localEntry = (entry as SysAssemblyStoredProcedure);
			List<SchemaDifferenceField> differences = null;
			bool result = true;
		
			if (!(options.IgnoreObjectPrincipals))
			{
				string principalPrincipal = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
				string principalLocal = localEntry.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, localEntry._principalID);
				if (!(ComparisonHelper.CompareString(principalPrincipal, principalLocal, options.UseCaseSensitiveMatching)))
				{
					if (differences == null)
					{
						differences = new List<SchemaDifferenceField>();
					}
					differences.Add(new SchemaDifferenceField("PrincipalID", "principal_id", principalPrincipal, principalLocal, FieldDifferenceType.MainEntry));
					result = false;
				}
			}

			
			string schemaPrincipal = Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);
			string schemaLocal = localEntry.Container.GetClassedObjectName(DatabaseObjectClass.Schema, localEntry._schemaID);
			if (!(ComparisonHelper.CompareString(schemaPrincipal, schemaLocal, options.UseCaseSensitiveMatching)))
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("SchemaID", "schema_id", schemaPrincipal, schemaLocal, FieldDifferenceType.MainEntry));
				result = false;
			}

			
			string assemblyPrincipal = Container.GetClassedObjectName(DatabaseObjectClass.Assembly, _assemblyID);
			string assemblyLocal = localEntry.Container.GetClassedObjectName(DatabaseObjectClass.Assembly, localEntry._assemblyID);
			if (!(ComparisonHelper.CompareString(assemblyPrincipal, assemblyLocal, options.UseCaseSensitiveMatching)))
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("AssemblyID", "assembly_id", assemblyPrincipal, assemblyLocal, FieldDifferenceType.MainEntry));
				result = false;
			}

			
			if (!(ComparisonHelper.CompareString(_assemblyClass, localEntry._assemblyClass, options.UseCaseSensitiveMatching)))
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("AssemblyClass", "assembly_class", _assemblyClass, localEntry._assemblyClass, FieldDifferenceType.MainEntry));
				result = false;
			}

			
			if (!(ComparisonHelper.CompareString(_assemblyMethod, localEntry._assemblyMethod, options.UseCaseSensitiveMatching)))
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("AssemblyMethod", "assembly_method", _assemblyMethod, localEntry._assemblyMethod, FieldDifferenceType.MainEntry));
				result = false;
			}

			if ((!(options.IgnoreNullOnNullInput)) && (_nullOnNullInput != localEntry._nullOnNullInput))
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("NullOnNullInput", "null_on_null_input", _nullOnNullInput.ToString(), localEntry._nullOnNullInput.ToString(), FieldDifferenceType.MainEntry));
				result = false;
			}

			
			if (!(options.IgnoreObjectExecuteAsPrincipals))
			{
				string executeAsPrincipalPrincipal = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
				string executeAsPrincipalLocal = localEntry.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, localEntry._executeAsPrincipalID);
				if (!(ComparisonHelper.CompareString(executeAsPrincipalPrincipal, executeAsPrincipalLocal, options.UseCaseSensitiveMatching)))
				{
					if (differences == null)
					{
						differences = new List<SchemaDifferenceField>();
					}
					differences.Add(new SchemaDifferenceField("ExecuteAsPrincipalID", "execute_as_principal_id", executeAsPrincipalPrincipal, executeAsPrincipalLocal, FieldDifferenceType.MainEntry));
					result = false;
				}
			}

			


			differenceFields = differences;
			return result;
		}



		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> result = new List<SysEntry>();
				
				SysEntry principalParentObject = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
				if (principalParentObject != null)
				{
					result.Add(principalParentObject);
				}
				
				SysEntry schemaParentObject = Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
				if (schemaParentObject != null)
				{
					result.Add(schemaParentObject);
				}
				
				SysEntry assemblyParentObject = Container.GetClassedObject(DatabaseObjectClass.Assembly, _assemblyID);
				if (assemblyParentObject != null)
				{
					result.Add(assemblyParentObject);
				}
				
				SysEntry execAsParentObject = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
				if (execAsParentObject != null)
				{
					result.Add(execAsParentObject);
				}

				result.AddRange(((SchemaEngine.Interfaces.Extenders.ProgrammableObjectExtender.ReferencedObjects(this))));

				return result;
			}
		}


		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return Container.GetClassedObject(DatabaseObjectClass.Assembly, _assemblyID);
			}
		}
		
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

		[XmlIgnore]
		public override string ObjectName
		{
			get
			{
				return _name;
			}
		}

		[XmlIgnore]
		public override int ParentObjectMajorId
		{
			get
			{
				return 0;
			}
		}

		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get
			{
				return _schemaID;
			}
		}

		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get
			{
				return _principalID;
			}
		}

		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get
			{
				return DatabaseObjectClass.ObjectOrColumn;
			}
		}

		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return DatabaseObjectSubClass.AssemblyStoredProcedure;
			}
		}

		[XmlIgnore]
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

		[XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get
			{
				return false;
			}
		}

		[XmlIgnore]
		public override string RepresentativeNoun
		{
			get
			{
				return "Assembly Stored Procedure";
			}
		}

		[XmlIgnore]
		public override string RepresentativePlural
		{
			get
			{
				return "Assembly Stored Procedures";
			}
		}

		[XmlIgnore]
		public override Image Icon
		{
			get
			{
				return (Resources.SysAssemblyStoredProcedure);
			}
		}

		[XmlIgnore]
		public override bool IsComparable
		{
			get
			{
				return true;
			}
		}

		[XmlIgnore]
		public override bool HasOwner
		{
			get
			{
				return true;
			}
		}

		[XmlIgnore]
		public override bool IsSchemaScoped
		{
			get
			{
				return true;
			}
		}

		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
			{
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
			}

			StringBuilder scriptBuilder = new StringBuilder(256);
			List<ScriptGenerationWarning> scriptWarnings = new List<ScriptGenerationWarning>(0);

			switch (generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					scriptBuilder.Append("DROP PROCEDURE ");
					scriptBuilder.Append(ObjectQualifiedName);
					break;
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
				
					scriptBuilder.Append("CREATE PROCEDURE ");
					scriptBuilder.AppendLine(ObjectQualifiedName);

					List<SysParameter> parameters = new List<SysParameter>(Parameters);
					if (parameters.Count > 0)
					{
						bool first = true;
						foreach (SysParameter parameter in parameters)
						{
							if (first)
							{
								first = false;
								scriptBuilder.Append(" (");
							}
							else
							{
								scriptBuilder.AppendLine(",");
								scriptBuilder.Append("  ");
							}

							scriptBuilder.Append(parameter.Name);
							scriptBuilder.Append(" ");
							scriptBuilder.Append(parameter.DescribeDataType(options, false, serverVersion, scriptWarnings));
						}
						
						scriptBuilder.AppendLine(")");
					}

					if (_executeAsPrincipalID > 0)
					{	
						SysEntry executeAsPrincipal = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
						if (executeAsPrincipal is SysDatabasePrincipal)
						{
							SysDatabasePrincipal executeAsDatabasePrincipal = (executeAsPrincipal as SysDatabasePrincipal);
							scriptBuilder.Append("WITH EXECUTE AS ");
							scriptBuilder.AppendLine(executeAsDatabasePrincipal.Name.DelimitSqlIdentifier());
						}
					}
					else if (_executeAsPrincipalID == -2)
					{
						scriptBuilder.AppendLine("WITH EXECUTE AS OWNER");
					}
						
					SysEntry assemblyEntry = Container.GetClassedObject(DatabaseObjectClass.Assembly, _assemblyID);
					if (assemblyEntry is SysAssembly)
					{
						SysAssembly assemblyReference = (assemblyEntry as SysAssembly);
					
						scriptBuilder.Append("AS EXTERNAL NAME ");
						scriptBuilder.Append(assemblyReference.Name.DelimitSqlIdentifier());
						scriptBuilder.Append(".");
						scriptBuilder.Append(_assemblyClass.DelimitSqlIdentifier());
						scriptBuilder.Append(".");
						scriptBuilder.Append(_assemblyMethod.DelimitSqlIdentifier());
					}
				
					break;
			}

			return new ScriptStorage(new string[] { scriptBuilder.ToString() }, scriptWarnings, this, serverVersion, generationType);
		}

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder resultBuilder = new StringBuilder(128);

			resultBuilder.Append("SELECT * FROM [sys].[procedures] ");
			resultBuilder.Append("WHERE ");
			resultBuilder.Append("[object_id] = OBJECT_ID(N'");
			resultBuilder.Append(ObjectQualifiedName.EscapeSqlQuotes());
			resultBuilder.Append("')");
			resultBuilder.Append(" AND ");
			resultBuilder.Append("[type] = 'PC'");
		
			return resultBuilder.ToString();
		}

		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2005;
			}
		}



		public override bool IsSupportedOnAzure
		{
			get
			{
				return false;
			}
		}
	}
}
