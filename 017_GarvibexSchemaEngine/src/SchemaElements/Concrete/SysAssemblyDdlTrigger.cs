using System;
using System.Collections.Generic;
using System.Drawing;
using System.Data;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Helper;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// This class represents the metadata associated with an Assembly DDL trigger. 
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysAssemblyDdlTrigger : SysEntry, IAssemblyEntry
	{
		private int _objectID = 0;
		private bool _isDisabled = false;
		private bool _isNotForReplication = false;
		private bool _isInsteadOfTrigger = false;
		
		private int _assemblyID = 0;
		private string _assemblyClass = string.Empty;
		private string _assemblyMethod = string.Empty;
		private bool _nullOnNullInput = false;
		private int _executeAsPrincipalID = 0;
		
		private string _name = string.Empty;
		private List<SysAssemblyDDLTriggerEvent> _assemblyDDLTriggerEvents = new List<SysAssemblyDDLTriggerEvent>();
		
		//
		// Public Properties
		public string Name
		{
			set
			{
				_name = value;
			}
			get
			{
				return _name;
			}
		}

		public int ObjectID
		{
			set
			{
				_objectID = value;
			}
			get
			{
				return _objectID;
			}
		}

		public bool IsDisabled
		{
			set
			{
				_isDisabled = value;
			}
			get
			{
				return _isDisabled;
			}
		}

		public bool IsNotForReplication
		{
			set
			{
				_isNotForReplication = value;
			}
			get
			{
				return _isNotForReplication;
			}
		}

		public bool IsInsteadOfTrigger
		{
			set
			{
				_isInsteadOfTrigger = value;
			}
			get
			{
				return _isInsteadOfTrigger;
			}
		}

		public int AssemblyId
		{
			set
			{
				_assemblyID = value;
			}
			get
			{
				return _assemblyID;
			}
		}

		public string AssemblyClass
		{
			set
			{
				_assemblyClass = value;
			}
			get
			{
				return _assemblyClass;
			}
		}

		public string AssemblyMethod
		{
			set
			{
				_assemblyMethod = value;
			}
			get
			{
				return _assemblyMethod;
			}
		}

		public bool NullOnNullInput
		{
			set
			{
				_nullOnNullInput = value;
			}
			get
			{
				return _nullOnNullInput;
			}
		}

		public int ExecuteAsPrincipalID
		{
			set
			{
				_executeAsPrincipalID = value;
			}
			get
			{
				return _executeAsPrincipalID;
			}
		}

		public List<SysAssemblyDDLTriggerEvent> AssemblyDDLTriggerEvents
		{
			set
			{
				_assemblyDDLTriggerEvents = value;
			}
			get
			{
				return _assemblyDDLTriggerEvents;
			}
		}

		public SysAssemblyDdlTrigger()
			: base()
		{
		}

		public SysAssemblyDdlTrigger(SysAssemblyDdlTrigger SourceObject)
		{
			this.Container = SourceObject.Container;
			
			this._name = SourceObject.Name;
			this._objectID = SourceObject.ObjectID;
			this._isDisabled = SourceObject.IsDisabled;
			this._isNotForReplication = SourceObject.IsNotForReplication;
			this._isInsteadOfTrigger = SourceObject.IsInsteadOfTrigger;
			this._assemblyID = SourceObject.AssemblyId;
			this._assemblyClass = SourceObject.AssemblyClass;
			this._assemblyMethod = SourceObject.AssemblyMethod;
			this._nullOnNullInput = SourceObject.NullOnNullInput;
			this._executeAsPrincipalID = SourceObject.ExecuteAsPrincipalID;
			for (int i = 0; i < SourceObject.AssemblyDDLTriggerEvents.Count; i++)
			{
				this._assemblyDDLTriggerEvents.Add(new SysAssemblyDDLTriggerEvent(SourceObject.AssemblyDDLTriggerEvents[i]));
			}
		}

		private SysAssemblyDdlTrigger(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}
		
		public override bool FromDataReader(IDataReader dataReader)
		{
			if(dataReader.IsDBNull(0) == false)
			{
				_name = dataReader.GetString(0);
			}

			if(dataReader.IsDBNull(1) == false)
			{
				_objectID = dataReader.GetInt32(1);
			}

			if(dataReader.IsDBNull(2) == false)
			{
				_isDisabled = dataReader.GetBoolean(2);
			}

			if(dataReader.IsDBNull(3) == false)
			{
				_isNotForReplication = dataReader.GetBoolean(3);
			}

			if(dataReader.IsDBNull(4) == false)
			{
				_isInsteadOfTrigger = dataReader.GetBoolean(4);
			}

			if(dataReader.IsDBNull(5) == false)
			{
				_assemblyID = dataReader.GetInt32(5);
			}

			if(dataReader.IsDBNull(6) == false)
			{
				_assemblyClass = dataReader.GetString(6);
			}

			if(dataReader.IsDBNull(7) == false)
			{
				_assemblyMethod = dataReader.GetString(7);
			}

			if(dataReader.IsDBNull(8) == false)
			{
				_nullOnNullInput = dataReader.GetBoolean(8);
			}

			if(dataReader.IsDBNull(9) == false)
			{
				_executeAsPrincipalID = dataReader.GetInt32(9);
			}
			
            SysAssemblyDDLTriggerEvent subObject = new SysAssemblyDDLTriggerEvent();
            subObject.FromDataReader(dataReader);
            if (subObject.IsValid)
            {
                _assemblyDDLTriggerEvents.Add(subObject);
            }

            int parentID = dataReader.GetInt32(1);
            while (true)
            {
                if (!dataReader.Read())
                {
                    return true;
                }

                if (dataReader.GetInt32(1) != parentID)
                {
                    break;
                }
                
                subObject = new SysAssemblyDDLTriggerEvent();
                subObject.FromDataReader(dataReader);
                if (subObject.IsValid)
                {
                    _assemblyDDLTriggerEvents.Add(subObject);
                }
            }
			
			return false;
		}
		
		public override bool IsEqualTo(
				SysEntry entry, 
				ComparisonOptions options, 
				IList<SchemaDifference> additionalDifferences, 
				out IList<SchemaDifferenceField> differenceFields)
		{
			if((!(entry is SysAssemblyDdlTrigger)))
			{
				differenceFields = null;
				return false;
			}
			
			SysAssemblyDdlTrigger castEntry = entry as SysAssemblyDdlTrigger;
			List<SchemaDifferenceField> returnFieldDiffs = null;
			bool returnValue = true;
			
			// Check main entry fields
			if((!options.IgnoreWithNoCheck) 
					&& (_isDisabled != castEntry._isDisabled))
			{
				if(returnFieldDiffs == null)
				{
					returnFieldDiffs = new List<SchemaDifferenceField>();
				}
				returnFieldDiffs.Add(new SchemaDifferenceField(
						"IsDisabled", 
						"is_disabled",
						_isDisabled.ToString(), 
						castEntry._isDisabled.ToString(), 
						FieldDifferenceType.MainEntry));
				returnValue = false;
			}
			
			if((!options.IgnoreNotForReplication) 
					&& (_isNotForReplication != castEntry._isNotForReplication))
			{
				if(returnFieldDiffs == null)
				{
					returnFieldDiffs = new List<SchemaDifferenceField>();
				}
				returnFieldDiffs.Add(new SchemaDifferenceField(
						"IsNotForReplication", 
						"is_not_for_replication",
						_isNotForReplication.ToString(), 
						castEntry._isNotForReplication.ToString(), 
						FieldDifferenceType.MainEntry));
				returnValue = false;
			}
			
			if(_isInsteadOfTrigger != castEntry._isInsteadOfTrigger)
			{
				if(returnFieldDiffs == null)
				{
					returnFieldDiffs = new List<SchemaDifferenceField>();
				}
				returnFieldDiffs.Add(new SchemaDifferenceField(
						"IsInsteadOfTrigger", 
						"is_instead_of_trigger",
						_isInsteadOfTrigger.ToString(), 
						castEntry._isInsteadOfTrigger.ToString(), 
						FieldDifferenceType.MainEntry));
				returnValue = false;
			}
			
			string localAssemblyRelPath = this.Container.GetClassedObjectName(
					DatabaseObjectClass.Assembly, _assemblyID);
			string remoteAssemblyRelPath = castEntry.Container.GetClassedObjectName(
					DatabaseObjectClass.Assembly, castEntry._assemblyID);
			if(ComparisonHelper.CompareString(
					localAssemblyRelPath, remoteAssemblyRelPath, options.UseCaseSensitiveMatching) 
					== false)
			{
				if(returnFieldDiffs == null)
				{
					returnFieldDiffs = new List<SchemaDifferenceField>();
				}
				returnFieldDiffs.Add(new SchemaDifferenceField(
						"AssemblyID", 
						"assembly_id",
						localAssemblyRelPath, 
						remoteAssemblyRelPath, 
						FieldDifferenceType.MainEntry));
				returnValue = false;
			}
			
			if(ComparisonHelper.CompareString(
					_assemblyClass, castEntry._assemblyClass, options.UseCaseSensitiveMatching) 
					== false)
			{
				if(returnFieldDiffs == null)
				{
					returnFieldDiffs = new List<SchemaDifferenceField>();
				}
				returnFieldDiffs.Add(new SchemaDifferenceField(
						"AssemblyClass", 
						"assembly_class",
						_assemblyClass, 
						castEntry._assemblyClass, 
						FieldDifferenceType.MainEntry));
				returnValue = false;
			}
			
			if(ComparisonHelper.CompareString(
					_assemblyMethod, castEntry._assemblyMethod, options.UseCaseSensitiveMatching) 
					== false)
			{
				if(returnFieldDiffs == null)
				{
					returnFieldDiffs = new List<SchemaDifferenceField>();
				}
				returnFieldDiffs.Add(new SchemaDifferenceField(
						"AssemblyMethod", 
						"assembly_method",
						_assemblyMethod, 
						castEntry._assemblyMethod, 
						FieldDifferenceType.MainEntry));
				returnValue = false;
			}
			
			if((!options.IgnoreNullOnNullInput) 
					&& (_nullOnNullInput != castEntry._nullOnNullInput))
			{
				if(returnFieldDiffs == null)
				{
					returnFieldDiffs = new List<SchemaDifferenceField>();
				}
				returnFieldDiffs.Add(new SchemaDifferenceField(
						"NullOnNullInput", 
						"null_on_null_input",
						_nullOnNullInput.ToString(), 
						castEntry._nullOnNullInput.ToString(), 
						FieldDifferenceType.MainEntry));
				returnValue = false;
			}
			
			if(!options.IgnoreObjectExecuteAsPrincipals)
			{
				string localExecuteAsPrincipal = this.Container.GetClassedObjectName(
						DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
				string remoteExecuteAsPrincipal = castEntry.Container.GetClassedObjectName(
						DatabaseObjectClass.DatabasePrincipal, castEntry._executeAsPrincipalID);
				if(ComparisonHelper.CompareString(
						localExecuteAsPrincipal, remoteExecuteAsPrincipal, 
						options.UseCaseSensitiveMatching) == false)
				{
					if(returnFieldDiffs == null)
					{
						returnFieldDiffs = new List<SchemaDifferenceField>();
					}
					returnFieldDiffs.Add(new SchemaDifferenceField(
							"ExecuteAsPrincipalID", 
							"execute_as_principal_id",
							localExecuteAsPrincipal, 
							remoteExecuteAsPrincipal, 
							FieldDifferenceType.MainEntry));
					returnValue = false;
				}
			}
			
			if(_assemblyDDLTriggerEvents.Count != castEntry._assemblyDDLTriggerEvents.Count)
			{
				if(returnFieldDiffs == null)
				{
					returnFieldDiffs = new List<SchemaDifferenceField>();
				}
				returnFieldDiffs.Add(new SchemaDifferenceField(
						"Event Count", 
						"Event Count", 
						_assemblyDDLTriggerEvents.Count.ToString(), 
						castEntry._assemblyDDLTriggerEvents.Count.ToString(), 
						FieldDifferenceType.SubEntryCount));
				returnValue = false;
			}
			else
			{
				// Subentry field checks
				_assemblyDDLTriggerEvents.Sort();
				castEntry._assemblyDDLTriggerEvents.Sort();
				for(int indx = 0; indx < _assemblyDDLTriggerEvents.Count; indx++)
				{
					SysAssemblyDDLTriggerEvent localDDLTriggerEvent = _assemblyDDLTriggerEvents[indx];
					SysAssemblyDDLTriggerEvent remoteDDLTriggerEvent = castEntry._assemblyDDLTriggerEvents[indx];
					
					if(localDDLTriggerEvent.EventType != remoteDDLTriggerEvent.EventType)
					{
						if(returnFieldDiffs == null)
						{
							returnFieldDiffs = new List<SchemaDifferenceField>();
						}
						returnFieldDiffs.Add(new SchemaDifferenceField(
								"EventType (SubObject " + indx.ToString() + ")", 
								"type (SubObject " + indx.ToString() + ")",
								localDDLTriggerEvent.EventType.ToString(), 
								remoteDDLTriggerEvent.EventType.ToString(), 
								FieldDifferenceType.SubEntry));
						returnValue = false;
					}
					
					if(localDDLTriggerEvent.IsFirst != remoteDDLTriggerEvent.IsFirst)
					{
						if(returnFieldDiffs == null)
						{
							returnFieldDiffs = new List<SchemaDifferenceField>();
						}
						returnFieldDiffs.Add(new SchemaDifferenceField(
								"IsFirst (SubObject " + indx.ToString() + ")", 
								"is_first (SubObject " + indx.ToString() + ")",
								localDDLTriggerEvent.IsFirst.ToString(), 
								remoteDDLTriggerEvent.IsFirst.ToString(), 
								FieldDifferenceType.SubEntry));
						returnValue = false;
					}
					
					if(localDDLTriggerEvent.IsLast != remoteDDLTriggerEvent.IsLast)
					{
						if(returnFieldDiffs == null)
						{
							returnFieldDiffs = new List<SchemaDifferenceField>();
						}
						returnFieldDiffs.Add(new SchemaDifferenceField(
								"IsLast (SubObject " + indx.ToString() + ")", 
								"is_last (SubObject " + indx.ToString() + ")",
								localDDLTriggerEvent.IsLast.ToString(), 
								remoteDDLTriggerEvent.IsLast.ToString(), 
								FieldDifferenceType.SubEntry));
						returnValue = false;
					}
				}
			}
			
			differenceFields = returnFieldDiffs;
			return returnValue;
		}
		
		//
		// Reference properties
		[System.Xml.Serialization.XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> retVal = new List<SysEntry>();
				
				SysEntry refObject = this.Container.GetClassedObject(
						DatabaseObjectClass.Assembly, _assemblyID);
				if(refObject != null)
				{
					retVal.Add(refObject);
				}
				refObject = this.Container.GetClassedObject(
						DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
				if(refObject != null)
				{
					retVal.Add(refObject);
				}
				
				return retVal;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get	
			{
				return this.Container.GetClassedObject(
						DatabaseObjectClass.Assembly, _assemblyID);
			}
		}
		
		//
		// General Properties
		[System.Xml.Serialization.XmlIgnore]
		public override int ObjectMajorId
		{
			get
			{
				return _objectID;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public override int ObjectMinorId
		{
			get
			{
				return 0;
			}
		}
		
		[System.Xml.Serialization.XmlIgnore]
		public override string ObjectName
		{
			get
			{
				return _name;
			}
		}
		
		[System.Xml.Serialization.XmlIgnore]
		public override int ParentObjectMajorId
		{
			get
			{
				return 0;
			}
		}
		
		[System.Xml.Serialization.XmlIgnore]
		public override int ObjectSchemaId
		{
			get
			{
				return 0;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public override int ObjectPrincipalId
		{
			get
			{
				return 0;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get
			{
				return DatabaseObjectClass.ObjectOrColumn;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return DatabaseObjectSubClass.AssemblyDdlTrigger;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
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
		
		[System.Xml.Serialization.XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get
			{
				return false;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public override string RepresentativeNoun
		{
			get
			{
				return "Assembly DDL Trigger";
			}
		}
		
		[System.Xml.Serialization.XmlIgnore]
		public override string RepresentativePlural
		{
			get
			{
				return "Assembly DDL Triggers";
			}
		}
		
		[System.Xml.Serialization.XmlIgnore]
		public override Image Icon
		{
			get
			{
				return Resources.SysAssemblyDDLTrigger;
			}
		}
		
		[System.Xml.Serialization.XmlIgnore]
		public override bool IsComparable
		{
			get
			{
				return true;
			}
		}
		
		[System.Xml.Serialization.XmlIgnore]
		public override bool HasOwner
		{
			get
			{
				return false;
			}
		}
		
		[System.Xml.Serialization.XmlIgnore]
		public override bool IsSchemaScoped
		{
			get
			{
				return false;
			}
		}
		
		//
		// Script
		public override ScriptStorage Script(
				ScriptGenerationType generationType, 
				GenerationOptions options, 
				DatabaseServerVersion serverVersion)
		{
			if(options == null)
			{
				throw new ArgumentException("Options must be a valid GenerationOptions structure", 
						"options");
			}
			
			System.Text.StringBuilder sqlBuilder = new System.Text.StringBuilder(256);
			List<ScriptGenerationWarning> scriptWarnings = new List<ScriptGenerationWarning>(0);
			List<string> sqlStatements = new List<string>();
			
			switch(generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
				{
					sqlBuilder.Append("DROP TRIGGER ");
					sqlBuilder.AppendLine(
							StringExtensions.DelimitSqlIdentifier(_name));
					sqlBuilder.Append("ON DATABASE;");
					
					sqlStatements.Add(sqlBuilder.ToString());
					break;
				}
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
				{
					sqlBuilder.Append("CREATE TRIGGER ");
					sqlBuilder.AppendLine(
							StringExtensions.DelimitSqlIdentifier(_name));
					sqlBuilder.AppendLine("ON DATABASE");
					
                    // WITH EXECUTE AS OWNER|<principal name>
					if(_executeAsPrincipalID > 0)
					{
						SysEntry relatedObject = this.Container.GetClassedObject(
								DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
						if(relatedObject is SysDatabasePrincipal)
						{
							SysDatabasePrincipal relatedPrincipal = relatedObject 
									as SysDatabasePrincipal;
							
							sqlBuilder.Append("WITH EXECUTE AS ");
							sqlBuilder.AppendLine(StringExtensions.DelimitSqlIdentifier(relatedPrincipal.Name));
						}
					}
					else if(_executeAsPrincipalID == -2)
					{
						sqlBuilder.AppendLine("WITH EXECUTE AS OWNER");
					}

					sqlBuilder.Append("AFTER ");
					bool isFirstEntry = true;
					
					foreach(SysAssemblyDDLTriggerEvent ddlTriggerEvent in _assemblyDDLTriggerEvents)
					{
						DdlTriggerEvent eventType = ddlTriggerEvent.EventType;
						
						if(!isFirstEntry)
						{
							sqlBuilder.Append(", ");
						}

						isFirstEntry = false;
						sqlBuilder.Append(eventType.GetSql());
                        
                        if((ddlTriggerEvent.IsFirst == true) || (ddlTriggerEvent.IsLast == true))
                        {
                            if(options.KeepTriggerOrder)
                            {
                                System.Text.StringBuilder fireFirstBuilder = new System.Text.StringBuilder(128);
                                fireFirstBuilder.Append("sp_settriggerorder");
                                fireFirstBuilder.Append("\r\n  @triggername = '");
                                fireFirstBuilder.Append(
                                    StringExtensions.EscapeSqlQuotes(
                                    StringExtensions.DelimitSqlIdentifier(_name)));
                                fireFirstBuilder.AppendLine("',");
                                if(ddlTriggerEvent.IsFirst == true)
                                {
                                    fireFirstBuilder.AppendLine("  @order       = 'First',");
                                }
                                else if(ddlTriggerEvent.IsLast == true)
                                {
                                    fireFirstBuilder.AppendLine("  @order       = 'Last',");
                                }
                                fireFirstBuilder.Append("  @stmttype    = '");
                                fireFirstBuilder.Append(ddlTriggerEvent.EventType.GetSql());
                                fireFirstBuilder.Append("'");
                                
                                sqlStatements.Add(fireFirstBuilder.ToString());
                            }
                        }
					}

					sqlBuilder.AppendLine();

                    // AS EXTERNAL NAME <assembly name>.<class name>.<method name>
					SysEntry assemblyObject = this.Container.GetClassedObject(
							DatabaseObjectClass.Assembly, _assemblyID);
					if(assemblyObject is SysAssembly)
					{
						SysAssembly assemblyEntry = assemblyObject as SysAssembly;
						
						sqlBuilder.Append("AS EXTERNAL NAME ");
						sqlBuilder.Append(StringExtensions.DelimitSqlIdentifier(assemblyEntry.Name));
						sqlBuilder.Append(".");
						sqlBuilder.Append(StringExtensions.DelimitSqlIdentifier(_assemblyClass));
						sqlBuilder.Append(".");
						sqlBuilder.Append(StringExtensions.DelimitSqlIdentifier(_assemblyMethod));
					}
					
					sqlStatements.Insert(0, sqlBuilder.ToString());
					break;
				}
			}
			return new ScriptStorage(
					sqlStatements,
					scriptWarnings,
					this,
					serverVersion,
					generationType);
		}
		
		//
		// Get Presence Check Sql
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			System.Text.StringBuilder sqlBuilder = new System.Text.StringBuilder(128);
			sqlBuilder.Append("SELECT * FROM [sys].[triggers] ");
			sqlBuilder.Append("WHERE ");
			sqlBuilder.Append("[name] = '");
			sqlBuilder.Append(StringExtensions.EscapeSqlQuotes(_name));
			sqlBuilder.Append("'");
			sqlBuilder.Append(" AND ");
			sqlBuilder.Append("[type] = 'TA'");
			sqlBuilder.Append(" AND ");
			sqlBuilder.Append("[parent_class] = 0");
			
			return sqlBuilder.ToString();
		}

        [System.Xml.Serialization.XmlIgnore]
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
