namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Data;
	using System.Data.Common;
	using System.Data.SqlClient;
	using System.Drawing;
	using System.Linq;
	using System.Text;
	using System.Xml.Serialization;
	using Garvibex.SchemaEngine.Comparison;
	using Garvibex.SchemaEngine.Configuration;
	using Garvibex.SchemaEngine.Enumerations;
	using Garvibex.SchemaEngine.Generation;
	using Garvibex.SchemaEngine.Properties;

	using GarbeNix.Common.Sql;

	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysService : SysEntry
	{

		#region Class Members

		private int _serviceID;
		private int _principalID;
		private int _serviceQueueID;

		#endregion
		#region Alteration Support

		[XmlIgnore]
		public override AlterGenerationSupport SupportsAlter
		{
			get
			{
				return AlterGenerationSupport.Extended;
			}
		}
		public override bool CanAlter(
			IList<SchemaDifferenceField> differenceFields,
			SynchronizationDirection direction,
			out ScriptGenerationType alternateScriptGenerationType)
		{
			alternateScriptGenerationType = ScriptGenerationType.Alter;
			return differenceFields.All(sdf => sdf.FieldName == "ServiceQueueID");
		}

		#endregion
		#region Standard Properties

		private string _name = string.Empty;
		public string Name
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
		public int ServiceID
		{
			get
			{
				return _serviceID;
			}
			set
			{
				_serviceID = value;
			}
		}
		public int PrincipalID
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
		public int ServiceQueueID
		{
			get
			{
				return _serviceQueueID;
			}
			set
			{
				_serviceQueueID = value;
			}
		}
		private List<SysServiceContractUsage> _serviceContractUsages = new List<SysServiceContractUsage>();
		public List<SysServiceContractUsage> ServiceContractUsages
		{
			get
			{
				return _serviceContractUsages;
			}
			set
			{
				_serviceContractUsages = value;
			}
		}

		#endregion
		#region Constructors

		public SysService()
		{
		}
		
		public SysService(SysService SourceObject)
		{
			Container = SourceObject.Container;
			_name = SourceObject.Name;
			_serviceID = SourceObject.ServiceID;
			_principalID = SourceObject.PrincipalID;
			_serviceQueueID = SourceObject.ServiceQueueID;

			for(int i = 0; i < SourceObject.ServiceContractUsages.Count; i++)
			{
				_serviceContractUsages.Add(new SysServiceContractUsage(SourceObject.ServiceContractUsages[i]));
			}

		}

		private SysService(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}

		#endregion
		#region Data Reader Translation

		public override bool FromDataReader(IDataReader dataReader)
		{
			if(!dataReader.IsDBNull(0)) _name = dataReader.GetString(0);
			if(!dataReader.IsDBNull(1)) _serviceID = dataReader.GetInt32(1);
			if(!dataReader.IsDBNull(2)) _principalID = dataReader.GetInt32(2);
			if(!dataReader.IsDBNull(3)) _serviceQueueID = dataReader.GetInt32(3);

			SysServiceContractUsage tempSysServiceContractUsage = new SysServiceContractUsage();
			tempSysServiceContractUsage.FromDataReader(dataReader);
			if(tempSysServiceContractUsage.IsValid)
				_serviceContractUsages.Add(tempSysServiceContractUsage);
			int currentMainId = dataReader.GetInt32(1);
			while(dataReader.Read())
			{
				if(dataReader.GetInt32(1) != currentMainId) return false;
				tempSysServiceContractUsage = new SysServiceContractUsage();
				tempSysServiceContractUsage.FromDataReader(dataReader);
				if(tempSysServiceContractUsage.IsValid)
					_serviceContractUsages.Add(tempSysServiceContractUsage);
			}

			return true;
		}

		#endregion
		#region Comparison

		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if(entry is SysService == false)
			{
				differenceFields = null;
				return false;
			}

			SysService castedEntry = (SysEntry)entry as SysService;
			
			List<SchemaDifferenceField> differenceList = null;
			bool returnValue = true;

			if(!options.IgnoreObjectPrincipals)
			{
				String ObjectPrincipalName1 = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
				String ObjectPrincipalName2 = castedEntry.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, castedEntry._principalID);
				if(!ComparisonHelper.CompareString(ObjectPrincipalName1, ObjectPrincipalName2, options.UseCaseSensitiveMatching))
				{
					if(differenceList == null) differenceList = new List<SchemaDifferenceField>();
					differenceList.Add(new SchemaDifferenceField("PrincipalID", "principal_id", ObjectPrincipalName1, ObjectPrincipalName2, FieldDifferenceType.MainEntry));
					returnValue = false;
				}
			}
			
			String Container1QualifiedObject1 = Container.GetQualifiedObjectName(_serviceQueueID);
			String Container1QualifiedObject2 = castedEntry.Container.GetQualifiedObjectName(castedEntry._serviceQueueID);
			if(!ComparisonHelper.CompareString(Container1QualifiedObject1, Container1QualifiedObject2, options.UseCaseSensitiveMatching))
			{
				if(differenceList == null) differenceList = new List<SchemaDifferenceField>();
				differenceList.Add(new SchemaDifferenceField("ServiceQueueID", "service_queue_id", Container1QualifiedObject1, Container1QualifiedObject2, FieldDifferenceType.MainEntry));
				returnValue = false;
			}


			if(_serviceContractUsages.Count != castedEntry._serviceContractUsages.Count)
			{
				if(differenceList == null) differenceList = new List<SchemaDifferenceField>();
				differenceList.Add(new SchemaDifferenceField("ContractUsage Count", "ContractUsage Count", _serviceContractUsages.Count.ToString(), castedEntry._serviceContractUsages.Count.ToString(), FieldDifferenceType.SubEntryCount));
				returnValue = false;
			}
			else
			{
				_serviceContractUsages.Sort();
				castedEntry._serviceContractUsages.Sort();
				for(int i = 0; i < _serviceContractUsages.Count; i++)
				{
					SysServiceContractUsage subEntry1 = _serviceContractUsages[i];
					SysServiceContractUsage subEntry2 = castedEntry._serviceContractUsages[i];


					String Container1SubEntryClassedObject1 = Container.GetClassedObjectName(DatabaseObjectClass.ServiceContract, subEntry1.ServiceContractID);
					String Container1SubEntryClassedObject2 = castedEntry.Container.GetClassedObjectName(DatabaseObjectClass.ServiceContract, subEntry2.ServiceContractID);
					if(!ComparisonHelper.CompareString(Container1SubEntryClassedObject1, Container1SubEntryClassedObject2, options.UseCaseSensitiveMatching))
					{
						if(differenceList == null) differenceList = new List<SchemaDifferenceField>();
						differenceList.Add(new SchemaDifferenceField("ServiceContractID (SubObject " + i.ToString() + ")", "service_contract_id (SubObject " + i.ToString() + ")", Container1SubEntryClassedObject1, Container1SubEntryClassedObject2, FieldDifferenceType.SubEntry));
						returnValue = false;
					}
				    
				}
			}

			differenceFields = differenceList;
			return returnValue;
		}

		#endregion
		#region ReferencedObjects and ParentObject

		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> returnList = new List<SysEntry>();
				SysEntry Container0ClassedObject2 = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
				if(Container0ClassedObject2 != null)
					returnList.Add(Container0ClassedObject2);
				SysEntry Container0GenericObject3 = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _serviceQueueID);
				if(Container0GenericObject3 != null)
					returnList.Add(Container0GenericObject3);


				List<int> processedServiceContractIDs = new List<int>();
				for(int i = 0; i < _serviceContractUsages.Count; i++)
				{
					if(!processedServiceContractIDs.Contains(_serviceContractUsages[i].ServiceContractID))
						processedServiceContractIDs.Add(_serviceContractUsages[i].ServiceContractID);
				}
				for(int i = 0; i < processedServiceContractIDs.Count; i++)
				{
					SysEntry Container0ClassedObject9 = Container.GetClassedObject(DatabaseObjectClass.ServiceContract, processedServiceContractIDs[i]);
					if(Container0ClassedObject9 != null)
						returnList.Add(Container0ClassedObject9);
				}

				return returnList;
			}
		}

		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _serviceQueueID);
			}
		}

		#endregion
		#region Object Properties

		[XmlIgnore]
		public override int ObjectMajorId
		{
			get { return _serviceID; }
		}

		[XmlIgnore]
		public override int ObjectMinorId
		{
			get { return 0; }
		}

		[XmlIgnore]
		public override string ObjectName
		{
			get { return _name; }
		}

		[XmlIgnore]
		public override int ParentObjectMajorId
		{
			get { return 0; }
		}

		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get { return 0; }
		}

		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get { return _principalID; }
		}

		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get { return DatabaseObjectClass.Service; }
		}

		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get { return DatabaseObjectSubClass.Service; }
		}

		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2005; }
		}

		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}

		[XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get { return false; }
		}

		[XmlIgnore]
		public override string RepresentativeNoun
		{
			get { return "Service"; }
		}

		[XmlIgnore]
		public override string RepresentativePlural
		{
			get { return "Services"; }
		}

		[XmlIgnore]
		public override Image Icon
		{
			get { return Resources.SysService; }
		}

		[XmlIgnore]
		public override bool IsComparable
		{
			get	{ return _serviceID > 65535; }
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
		#region Scripting

		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if(options == null) throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

			StringBuilder returnValue = new StringBuilder(256);
			List<ScriptGenerationWarning> Warnings = new List<ScriptGenerationWarning>(0);

			switch(generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
			returnValue.Append("DROP SERVICE ");
			returnValue.Append(_name.DelimitSqlIdentifier());
					break;
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:

					returnValue.Append("CREATE SERVICE ");
					returnValue.AppendLine(_name.DelimitSqlIdentifier());
					String PrincipalContainerObjectName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
					if(!string.IsNullOrEmpty(PrincipalContainerObjectName))
					{
						returnValue.Append("AUTHORIZATION ");
						returnValue.AppendLine(PrincipalContainerObjectName.DelimitSqlIdentifier());
					}

					SysEntry tempServiceQueue = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _serviceQueueID);
					if(tempServiceQueue is SysServiceQueue)
					{
						SysServiceQueue realServiceQueue = tempServiceQueue as SysServiceQueue;
			returnValue.Append("ON QUEUE ");
			returnValue.AppendLine(realServiceQueue.ObjectQualifiedName);
					}

					if(_serviceContractUsages.Count > 0)
					{
					returnValue.AppendLine("(");
					bool firstItem = true;
					foreach(SysServiceContractUsage subEntry in _serviceContractUsages)
					{
						if(firstItem)
						{
							firstItem = false;
						}
						else
						{
						returnValue.AppendLine(",");
						}
					    returnValue.Append(Container.GetClassedObjectName(DatabaseObjectClass.ServiceContract, subEntry.ServiceContractID).DelimitSqlIdentifier());
					}
					returnValue.AppendLine(")");
					}
					break;

				case ScriptGenerationType.Alter:
                    returnValue.Append("ALTER SERVICE ");
                    returnValue.AppendLine(_name.DelimitSqlIdentifier());
                    SysEntry tempServiceQue = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _serviceQueueID);
                    if (tempServiceQue is SysServiceQueue)
                    {
                        SysServiceQueue realServiceQueue = tempServiceQue as SysServiceQueue;
                        returnValue.Append("ON QUEUE ");
                        returnValue.AppendLine(realServiceQueue.ObjectQualifiedName);
                    }
					break;

			}

			return new ScriptStorage(new string[] {returnValue.ToString()}, Warnings, this, serverVersion, generationType);
		}

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder returnValue = new StringBuilder(128);

			returnValue.Append("SELECT * FROM [sys].[services] ");
			returnValue.Append("WHERE ");
			returnValue.Append("[name] = '");
			returnValue.Append(_name.EscapeSqlQuotes());
			returnValue.Append("'");

			return returnValue.ToString();
		}
		#endregion


		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2005; }
		}
        
        public override bool IsSupportedOnAzure
        {
            get { return false; }
        }
	}
}
