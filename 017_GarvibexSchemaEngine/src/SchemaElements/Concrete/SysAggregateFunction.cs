using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Text;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Interfaces.Extenders;
using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public class SysAggregateFunction : SysObject, IProgrammableObject, ISchemaScopedObject, IEntry, IResolvableTarget, IAssemblyEntry
	{
		#region Fields

		private string _name = String.Empty;
		
		private int _objectID = default( int );
		
		private int _principalID = default( int );
		
		private int _schemaID = default( int );
		            
		private int _assemblyID = default( int );
		
		private string _assemblyClass = String.Empty;
		
		private string _assemblyMethod = String.Empty;

		private bool _nullOnNullInput = default( bool );
		
		private int _executeAsPrincipalID = default( int );

		#endregion // Fields

		#region Constructors

		/// <summary>Uninitialized constructor.</summary>
		public SysAggregateFunction()
		{
		}

		/// <summary>Clone constructor.</summary>
		public SysAggregateFunction(SysAggregateFunction SourceObject)
		{
			this.Container = SourceObject.Container;
			
			this._name = SourceObject.Name;					
			this._objectID = SourceObject.ObjectId;					
			this._principalID = SourceObject.PrincipalId;					
			this._schemaID = SourceObject.SchemaId;					
		    this._assemblyID = SourceObject.AssemblyId;					
			this._assemblyClass = SourceObject.AssemblyClass;					
			this._assemblyMethod = SourceObject.AssemblyMethod;
			this._nullOnNullInput = SourceObject.NullOnNullInput;					
			this._executeAsPrincipalID = SourceObject.ExecuteAsPrincipalID;  
		}

		private SysAggregateFunction(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}

		#endregion // Constructors
	
		#region Properties
		
		[XmlIgnore()]
		public System.Collections.Generic.IEnumerable<SysParameter> Parameters
		{
			get { return this.Container.GetParametersForObject(this); }
		}
        
		[XmlIgnore()]
		public bool ParameterListRequiresBrackets
		{
			get { return true; }
		}


		/// <summary>Gets a resolved object that represents this object. Only override if the object CAN be resolved (tables, views etc...)</summary>
		public IResolvedObject GetResolvedObject(IResolvableObject resolvableObject)
		{
			return new SysAggregateFunctionSynonym(resolvableObject, this);
		}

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
		

		public int AssemblyId
		{
			get { return _assemblyID; }
			set { _assemblyID = value; }
		}
		

		public string AssemblyClass
		{
			get { return _assemblyClass; }
			set { _assemblyClass = value; }
		}
		

		public string AssemblyMethod
		{
			get { return _assemblyMethod; }
			set { _assemblyMethod = value; }
		}

		public bool NullOnNullInput
		{
			get { return _nullOnNullInput; }
			set { _nullOnNullInput = value; }
		}
		

		public int ExecuteAsPrincipalID
		{
			get { return _executeAsPrincipalID; }
			set { _executeAsPrincipalID = value; }
		}

		#endregion // Properties

		#region Methods

		public override bool FromDataReader(IDataReader dataReader)
		{
			
            if (!dataReader.IsDBNull(0))
                _name = (dataReader.GetString(0));

            if (!dataReader.IsDBNull(1))
                _objectID = (dataReader.GetInt32(1));

            if (!dataReader.IsDBNull(2))
                _principalID = (dataReader.GetInt32(2));

            if (!dataReader.IsDBNull(3))
                _schemaID = (dataReader.GetInt32(3));
				
            if (!dataReader.IsDBNull(4))
                _assemblyID = (dataReader.GetInt32(4));

            if (!dataReader.IsDBNull(5))
                _assemblyClass = (dataReader.GetString(5));

            if (!dataReader.IsDBNull(6))
                _assemblyMethod = (dataReader.GetString(6));

            if (!dataReader.IsDBNull(7))
                _nullOnNullInput = (dataReader.GetBoolean(7));

            if (!dataReader.IsDBNull(8))
                _executeAsPrincipalID = (dataReader.GetInt32(8));

            return !dataReader.Read();
		}
			
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!( entry is SysAggregateFunction ))
			{
				differenceFields = null;
				return false;
			}

			var comparisonObject = entry as SysAggregateFunction;

            List<SchemaDifferenceField> internalDifferenceFields = null;

			// compare the main entry for the SysObject
			bool equalObject = true;		
            
            if(!options.IgnoreObjectPrincipals)
            {
                string thisPrincipal  = this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
                string comparePrincipal = comparisonObject.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, comparisonObject._principalID);
                if (!ComparisonHelper.CompareString(thisPrincipal, comparePrincipal, options.UseCaseSensitiveMatching))
                {
                    if (internalDifferenceFields == null)
                        internalDifferenceFields = new List<SchemaDifferenceField>();
						
					internalDifferenceFields.Add(new SchemaDifferenceField("PrincipalID", "principal_id", thisPrincipal, comparePrincipal, FieldDifferenceType.MainEntry));
					equalObject = false;
                }

            }

            string thisSchema  = this.Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);
            string compareSchema = comparisonObject.Container.GetClassedObjectName(DatabaseObjectClass.Schema, comparisonObject._schemaID);
            if (!ComparisonHelper.CompareString(thisSchema, compareSchema, options.UseCaseSensitiveMatching))
            {
                if (internalDifferenceFields == null)
                    internalDifferenceFields = new List<SchemaDifferenceField>();
						
					internalDifferenceFields.Add(new SchemaDifferenceField("SchemaID", "schema_id", thisSchema, compareSchema, FieldDifferenceType.MainEntry));
					equalObject = false;
            }

            string thisAssembly  = this.Container.GetClassedObjectName(DatabaseObjectClass.Assembly, _assemblyID);
            string compareAssembly = comparisonObject.Container.GetClassedObjectName(DatabaseObjectClass.Assembly, comparisonObject._assemblyID);
            if (!ComparisonHelper.CompareString(thisAssembly, compareAssembly, options.UseCaseSensitiveMatching))
            {
                if (internalDifferenceFields == null)
                    internalDifferenceFields = new List<SchemaDifferenceField>();
						
					internalDifferenceFields.Add(new SchemaDifferenceField("AssemblyID", "assembly_id", thisAssembly, compareAssembly, FieldDifferenceType.MainEntry));
					equalObject = false;
            }

			if (!ComparisonHelper.CompareString(_assemblyClass, comparisonObject._assemblyClass, options.UseCaseSensitiveMatching))
			{
				if (internalDifferenceFields == null)
					internalDifferenceFields = new List<SchemaDifferenceField>();
						
				internalDifferenceFields.Add(new SchemaDifferenceField("AssemblyClass", "assembly_class", _assemblyClass, comparisonObject._assemblyClass, FieldDifferenceType.MainEntry));
				equalObject = false;
			}
			
			if (!ComparisonHelper.CompareString(_assemblyMethod, comparisonObject._assemblyMethod, options.UseCaseSensitiveMatching))
			{
				if (internalDifferenceFields == null)
					internalDifferenceFields = new List<SchemaDifferenceField>();
						
				internalDifferenceFields.Add(new SchemaDifferenceField("AssemblyMethod", "assembly_method", _assemblyMethod, comparisonObject._assemblyMethod, FieldDifferenceType.MainEntry));
				equalObject = false;
			}
   
            if (!options.IgnoreNullOnNullInput && _nullOnNullInput != comparisonObject._nullOnNullInput)
            {
                if (internalDifferenceFields == null)
                    internalDifferenceFields = new List<SchemaDifferenceField>();
						
					internalDifferenceFields.Add(new SchemaDifferenceField("NullOnNullInput", "null_on_null_input", _nullOnNullInput.ToString(), comparisonObject._nullOnNullInput.ToString(), FieldDifferenceType.MainEntry));
					equalObject = false;
            }

            if(!options.IgnoreObjectExecuteAsPrincipals)
            {
                string thisExecuteAsPrincipal  = this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
                string compareExecuteAsPrincipal = comparisonObject.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, comparisonObject._executeAsPrincipalID);
                if (!ComparisonHelper.CompareString(thisExecuteAsPrincipal, compareExecuteAsPrincipal, options.UseCaseSensitiveMatching))
                {
                    if (internalDifferenceFields == null)
                        internalDifferenceFields = new List<SchemaDifferenceField>();
						
					internalDifferenceFields.Add(new SchemaDifferenceField("ExecuteAsPrincipalID", "execute_as_principal_id", thisExecuteAsPrincipal, compareExecuteAsPrincipal, FieldDifferenceType.MainEntry));
					equalObject = false;
                }

            }

			differenceFields = internalDifferenceFields;
			return equalObject;
		}

		#region Esoteric Methods


		[XmlIgnore()]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> returnObjects = new List<SysEntry>();
				
				SysEntry principalRef = this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, this._principalID);
				if (principalRef != null)
					returnObjects.Add(principalRef);

				SysEntry schemaRef = this.Container.GetClassedObject(DatabaseObjectClass.Schema, this._schemaID);
				if (schemaRef != null)
					returnObjects.Add(schemaRef);

				SysEntry assemblyRef = this.Container.GetClassedObject(DatabaseObjectClass.Assembly, this._assemblyID);
				if (assemblyRef != null)
					returnObjects.Add(assemblyRef);

				SysEntry executeAsPrincipalRef = this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, this._executeAsPrincipalID);
				if (executeAsPrincipalRef != null)
					returnObjects.Add(executeAsPrincipalRef);


				returnObjects.AddRange(ProgrammableObjectExtender.ReferencedObjects(this));

				return returnObjects;
			}
		}


		[XmlIgnore()]
		internal override SysEntry ParentObjectInternal
		{
			get { return this.Container.GetClassedObject(DatabaseObjectClass.Schema, this._schemaID); }
		}

		[XmlIgnore()]
		public override int ObjectMajorId
		{
			get { return _objectID; }
		}

		[XmlIgnore()]
		public override int ObjectMinorId
		{
			get { return 0; }
		}

		[XmlIgnore()]
		public override string ObjectName
		{
			get { return _name; }
		}

		[XmlIgnore()]
		public override int ParentObjectMajorId
		{
			get { return 0; }
		}

        [XmlIgnore()]
        public override int ObjectSchemaId
        {
            get { return _schemaID; }
        }

        [XmlIgnore()]
        public override int ObjectPrincipalId
        {
            get { return _principalID; }
        }

		[XmlIgnore()]
		public override DatabaseObjectClass ObjectClass
		{
			get { return DatabaseObjectClass.ObjectOrColumn; }
		}

		[XmlIgnore()]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get { return DatabaseObjectSubClass.AggregateFunction; }
		}

		[XmlIgnore()]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2005; }
		}

		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}

		[XmlIgnore()]
		public override bool RequiresDependencyChecking
		{
			get { return false; }
		}

		[XmlIgnore()]
		public override string RepresentativeNoun
		{
			get { return "Aggregate Function"; }
		}

		[XmlIgnore()]
		public override string RepresentativePlural
		{
			get { return "Aggregate Functions"; }
		}

		[XmlIgnore()]
		public override System.Drawing.Image Icon
		{
			get { return SchemaEngine.Properties.Resources.SysAggregateFunction; }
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
			get { return true; }
		}

		#endregion // Esoteric Methods

		#region Scripting Functions

		public override Generation.ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, Enumerations.DatabaseServerVersion serverVersion)
		{
			if ( options == null )
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

            StringBuilder script = new StringBuilder(256);
            List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);

            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    script.Append("DROP AGGREGATE ");
                    script.Append(this.ObjectQualifiedName);
                    break;

                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    script.Append("CREATE AGGREGATE ");
                    script.AppendLine(this.ObjectQualifiedName);

                    SysParameter returnParameter = null;
                    List<SysParameter> parameterList = new List<SysParameter>(this.Parameters);

                    if (parameterList.Count > 0)
                    {
                        bool firstitem = true;
                        foreach (SysParameter parameter in this.Parameters)
                        {
                            if (parameter.ParameterID != 0)
                            {
                                if (firstitem)
                                {
                                    firstitem = false;
                                    script.Append(" (");
                                }
                                else
                                {
                                    script.AppendLine(",");
                                    script.Append("  ");
                                }

                                script.Append(parameter.Name);
                                script.Append(" ");
                                script.Append(parameter.DescribeDataType(options, false, serverVersion, warnings));
                            }
                            else
                            {
                                returnParameter = parameter;
                            }
                        }

                        script.AppendLine(")");
                    }

                    if (returnParameter != null)
                    {
                        script.Append("RETURNS ");
                        script.AppendLine(returnParameter.DescribeDataType(options, true, serverVersion, warnings));
                    }

                    var assemblyReference = this.Container.GetClassedObject(DatabaseObjectClass.Assembly, this._assemblyID);
                    if (assemblyReference is SysAssembly)
                    {
                    	var assemblyObject = assemblyReference as SysAssembly;
                        script.Append("EXTERNAL NAME ");
                        script.Append(assemblyObject.Name.DelimitSqlIdentifier());
                        script.Append(".");
                        script.Append(_assemblyClass);
                    }
                    break;

            }


            return new ScriptStorage(new string[] { script.ToString() }, warnings, this, serverVersion, generationType);
		}

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			var sw = new StringBuilder(128);

			sw.Append("SELECT * FROM [sys].[objects] ");
			sw.Append("WHERE ");
			sw.Append("[object_id] = OBJECT_ID(N'"); 
			sw.Append(this.ObjectQualifiedName.Replace("'", "''"));
			sw.Append("')");
			sw.Append(" AND ");
			sw.Append("[type] = 'AF'");

			return sw.ToString();
		}

		#endregion // Scripting Functions

		#region SQL Compatibility Code Functions
		
		
		[XmlIgnore()]
		public override DatabaseServerVersion CompatibilityLevel
		{
		    get 
		    {
            	return DatabaseServerVersion.SqlServer2005;
            }
		}

		public override bool IsSupportedOnAzure
		{
			get { return false; }
		}

		#endregion // SQL Compatibility Code Functions
		
		#endregion // Methods
	}
}
