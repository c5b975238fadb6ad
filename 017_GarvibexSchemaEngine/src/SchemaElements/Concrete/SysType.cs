using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Text;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Data;
using System.Xml.Serialization;
using System.Drawing;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Properties;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Comparison;
using System.Globalization;
using System.Linq;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Interfaces;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	[GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysType: SysEntry, IConstrainableObject
	{
		#region Properties
		private string _name = string.Empty;
		public string Name
		{
			get { return _name; }
			set { _name=value; }
		}
		private Byte _systemTypeID = 0;
		public Byte SystemTypeID
		{
			get { return _systemTypeID; }
			set { _systemTypeID=value; }
		}
		private int _userTypeID = 0;
		public int UserTypeID
		{
			get { return _userTypeID; }
			set { _userTypeID=value; }
		}
		private int _schemaID = 0;
		public int SchemaID
		{
			get { return _schemaID; }
			set { _schemaID=value; }
		}
		private int _principalID = 0;
		public int PrincipalID
		{
			get { return _principalID; }
			set { _principalID=value; }
		}
		private short _maxLength = 0;
		public short MaxLength
		{
			get { return _maxLength; }
			set { _maxLength=value; }
		}
		private Byte _precision = 0;
		public Byte Precision
		{
			get { return _precision; }
			set { _precision=value; }
		}
		private Byte _scale = 0;
		public Byte Scale
		{
			get { return _scale; }
			set { _scale=value; }
		}
		private string _collationName = string.Empty;
		public string CollationName
		{
			get { return _collationName; }
			set { _collationName=value; }
		}
		private bool _isNullable = false;
		public bool IsNullable
		{
			get { return _isNullable; }
			set { _isNullable=value; }
		}
		private bool _isUserDefined = false;
		public bool IsUserDefined
		{
			get { return _isUserDefined; }
			set { _isUserDefined=value; }
		}
		private int _defaultObjectID = 0;
		public int DefaultObjectID
		{
			get { return _defaultObjectID; }
			set { _defaultObjectID=value; }
		}
		private int _ruleObjectID = 0;
		public int RuleObjectID
		{
			get { return _ruleObjectID; }
			set { _ruleObjectID=value; }
		}
		private bool _isTableType = false;
		public bool IsTableType
		{
			get { return _isTableType; }
			set { _isTableType=value; }
		}
		private int _typeTableObjectID = 0;
		public int TypeTableObjectID
		{
			get { return _typeTableObjectID; }
			set { _typeTableObjectID=value; }
		}
        private bool _isMemoryOptimized;
        public bool IsMemoryOptimized
        {
            get { return _isMemoryOptimized; }
            set { _isMemoryOptimized = value; }
        }
		[XmlIgnore]
		public IEnumerable<SysColumn> Columns
		{
			get
			{
				if (!_isTableType)
				{
					return Enumerable.Empty<SysColumn>();
				}
				return Container.GetColumnsForObject(_typeTableObjectID);
			}
		}
		[XmlIgnore]
		public IEnumerable<SysConstraint> Constraints
		{
			get
			{
				if (!_isTableType)
				{
					return Enumerable.Empty<SysConstraint>();
				}
				return Container.GetChildObjects(_typeTableObjectID, false, false).OfType<SysConstraint>();
			}
		}
		#endregion
		#region Constructors
		public SysType()
		{
		}
		public SysType(SysType SourceObject)
		{
			Container=SourceObject.Container;
			_name=SourceObject.Name;
			_systemTypeID=SourceObject.SystemTypeID;
			_userTypeID=SourceObject.UserTypeID;
			_schemaID=SourceObject.SchemaID;
			_principalID=SourceObject.PrincipalID;
			_maxLength=SourceObject.MaxLength;
			_precision=SourceObject.Precision;
			_scale=SourceObject.Scale;
			_collationName=SourceObject.CollationName;
			_isNullable=SourceObject.IsNullable;
			_isUserDefined=SourceObject.IsUserDefined;
			_defaultObjectID=SourceObject.DefaultObjectID;
			_ruleObjectID=SourceObject.RuleObjectID;
			_isTableType=SourceObject.IsTableType;
			_typeTableObjectID=SourceObject.TypeTableObjectID;
			_isMemoryOptimized=SourceObject.IsMemoryOptimized;
		} // End of constructor
		private SysType(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		} // End of constructor
		#endregion // End of Constructors
		#region Statics
		[Localizable(false)]
		public Type GetNetType()
		{
			// find the outermost type for which we can exactly determine a
			// corresponding .NET Framework type
			SysType currentType = this;
			if (_userTypeID != _systemTypeID)
			{
				SysType systemType = Container.GetClassedObject(DatabaseObjectClass.Type,
					_systemTypeID) as SysType;
				if (systemType != null)
				{
					currentType = systemType;
				}
			}
			string typeName = currentType.Name;
			if (typeName.Equals("bigint", StringComparison.OrdinalIgnoreCase))
			{
				return typeof (long);
			}
			if (typeName.Equals("binary", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("varbinary", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("timestamp", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("image", StringComparison.OrdinalIgnoreCase))
			{
				return typeof (byte[]);
			}
			if (typeName.Equals("bit", StringComparison.OrdinalIgnoreCase))
			{
				return typeof (bool);
			}
			if (typeName.Equals("date", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("datetime", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("datetime2", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("smalldatetime", StringComparison.OrdinalIgnoreCase))
			{
				return typeof (DateTime);
			}
			if (typeName.Equals("datetimeoffset", StringComparison.OrdinalIgnoreCase))
			{
				return typeof (DateTimeOffset);
			}
			if (typeName.Equals("decimal", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("money", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("numeric", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("smallmoney", StringComparison.OrdinalIgnoreCase))
			{
				return typeof (decimal);
			}
			if (typeName.Equals("float", StringComparison.OrdinalIgnoreCase))
			{
				return typeof (double);
			}
			if (typeName.Equals("int", StringComparison.OrdinalIgnoreCase))
			{
				return typeof (int);
			}
			if (typeName.Equals("real", StringComparison.OrdinalIgnoreCase))
			{
				return typeof (float);
			}
			if (typeName.Equals("smallint", StringComparison.OrdinalIgnoreCase))
			{
				return typeof (short);
			}
			if (typeName.Equals("time", StringComparison.OrdinalIgnoreCase))
			{
				return typeof (TimeSpan);
			}
			if (typeName.Equals("tinyint", StringComparison.OrdinalIgnoreCase))
			{
				return typeof (byte);
			}
			if (typeName.Equals("uniqueidentifier", StringComparison.OrdinalIgnoreCase))
			{
				return typeof (Guid);
			}
			if (typeName.Equals("varchar", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("text", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("sysname", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("nvarchar", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("ntext", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("nchar", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("char", StringComparison.OrdinalIgnoreCase) ||
				typeName.Equals("xml", StringComparison.OrdinalIgnoreCase))
			{
				return typeof (string);
			}
			return typeof (object);
		}
		[XmlIgnore]
		public bool IsLobType
		{
			get
			{
				string typeName = Name.ToLowerInvariant();
				if (_isUserDefined)
				{
					SysEntry systemType = Container.GetClassedObject(DatabaseObjectClass.Type,
						_systemTypeID);
					if (systemType is SysType)
					{
						typeName = (systemType as SysType)._name.ToLowerInvariant();
					}
				}
				switch (typeName)
				{
					case "image":
					case "ntext":
					case "text":
					case "xml":
						return true;
					case "varchar":
					case "nvarchar":
					case "varbinary":
						return _maxLength == -1;
					default:
						return false;
				}
			}
		}
		#endregion
		#region Methods
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0)) _name = dataReader.GetString(0);
			if (!dataReader.IsDBNull(1)) _systemTypeID = dataReader.GetByte(1);
			if (!dataReader.IsDBNull(2)) _userTypeID = dataReader.GetInt32(2);
			if (!dataReader.IsDBNull(3)) _schemaID = dataReader.GetInt32(3);
			if (!dataReader.IsDBNull(4)) _principalID = dataReader.GetInt32(4);
			if (!dataReader.IsDBNull(5)) _maxLength = dataReader.GetInt16(5);
			if (!dataReader.IsDBNull(6)) _precision = dataReader.GetByte(6);
			if (!dataReader.IsDBNull(7)) _scale = dataReader.GetByte(7);
			if (!dataReader.IsDBNull(8)) _collationName = dataReader.GetString(8);
			if (!dataReader.IsDBNull(9)) _isNullable = dataReader.GetBoolean(9);
			if (!dataReader.IsDBNull(10)) _isUserDefined = dataReader.GetBoolean(10);
			if (!dataReader.IsDBNull(11)) _defaultObjectID = dataReader.GetInt32(11);
			if (!dataReader.IsDBNull(12)) _ruleObjectID = dataReader.GetInt32(12);
			if (!dataReader.IsDBNull(13)) _isTableType = dataReader.GetBoolean(13);
			if (!dataReader.IsDBNull(14)) _typeTableObjectID = dataReader.GetInt32(14);
            if (dataReader.FieldCount > 15 && !dataReader.IsDBNull(15)) IsMemoryOptimized = dataReader.GetBoolean(15);
			return !dataReader.Read();
		} // End of FromDataReader()
		#endregion // End of Methods
		#region Comparison
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysType))
			{
				differenceFields=null;
				return false;
			}
			SysType objectToCompare=entry as SysType;
			List<SchemaDifferenceField> currentDifferenceFields=null;
			bool entriesAreEqual=true;
			if (!ComparisonHelper.CompareString(_name, objectToCompare._name, options.UseCaseSensitiveMatching))
			{
				if (currentDifferenceFields==null)
				{
					currentDifferenceFields=new List<SchemaDifferenceField>();
				}
				currentDifferenceFields.Add(new SchemaDifferenceField("Name", "name", _name, objectToCompare._name, FieldDifferenceType.MainEntry));
				entriesAreEqual=false;
			}
			string firstSystemTypeName=this.Container.GetClassedObjectName(DatabaseObjectClass.Type, _systemTypeID);
			string secondSystemTypeName=objectToCompare.Container.GetClassedObjectName(DatabaseObjectClass.Type, objectToCompare._systemTypeID);
			if (!ComparisonHelper.CompareString(firstSystemTypeName, secondSystemTypeName, options.UseCaseSensitiveMatching))
			{
				if (currentDifferenceFields==null)
				{
					currentDifferenceFields=new List<SchemaDifferenceField>();
				}
				currentDifferenceFields.Add(new SchemaDifferenceField("SystemTypeID", "system_type_id", firstSystemTypeName, secondSystemTypeName, FieldDifferenceType.MainEntry));
				entriesAreEqual=false;
			}
			string firstSchemaName=this.Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);
			string secondSchemaName=objectToCompare.Container.GetClassedObjectName(DatabaseObjectClass.Schema, objectToCompare._schemaID);
			if (!ComparisonHelper.CompareString(firstSchemaName, secondSchemaName, options.UseCaseSensitiveMatching))
			{
				if (currentDifferenceFields==null)
				{
					currentDifferenceFields=new List<SchemaDifferenceField>();
				}
				currentDifferenceFields.Add(new SchemaDifferenceField("SchemaID", "schema_id", firstSchemaName, secondSchemaName, FieldDifferenceType.MainEntry));
				entriesAreEqual=false;
			}
			if (!options.IgnoreObjectPrincipals)
			{
				string firstObjectPrincipalName=this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
				string secondObjectPrincipalName=objectToCompare.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, objectToCompare._principalID);
				if (!ComparisonHelper.CompareString(firstObjectPrincipalName, secondObjectPrincipalName, options.UseCaseSensitiveMatching))
				{
					if (currentDifferenceFields==null)
					{
						currentDifferenceFields=new List<SchemaDifferenceField>();
					}
					currentDifferenceFields.Add(new SchemaDifferenceField("PrincipalID", "principal_id", firstObjectPrincipalName, secondObjectPrincipalName, FieldDifferenceType.MainEntry));
					entriesAreEqual=false;
				}
			}
			if (!options.IgnoreMaxLength)
			{
				if (_maxLength!=objectToCompare._maxLength)
				{
					if (currentDifferenceFields==null)
					{
						currentDifferenceFields=new List<SchemaDifferenceField>();
					}
					currentDifferenceFields.Add(new SchemaDifferenceField("MaxLength", "max_length", _maxLength.ToString(), objectToCompare._maxLength.ToString(), FieldDifferenceType.MainEntry));
					entriesAreEqual=false;
				}
			}
			if (!options.IgnorePrecisionAndScale)
			{
				if (_precision!=objectToCompare._precision)
				{
					if (currentDifferenceFields==null)
					{
						currentDifferenceFields=new List<SchemaDifferenceField>();
					}
					currentDifferenceFields.Add(new SchemaDifferenceField("Precision", "precision", _precision.ToString(), objectToCompare._precision.ToString(), FieldDifferenceType.MainEntry));
					entriesAreEqual=false;
				}
			}
			if (!options.IgnorePrecisionAndScale)
			{
				if (_scale!=objectToCompare._scale)
				{
					if (currentDifferenceFields==null)
					{
						currentDifferenceFields=new List<SchemaDifferenceField>();
					}
					currentDifferenceFields.Add(new SchemaDifferenceField("Scale", "scale", _scale.ToString(), objectToCompare._scale.ToString(), FieldDifferenceType.MainEntry));
					entriesAreEqual=false;
				}
			}
			if (!options.IgnoreCollations)
			{
				if (!ComparisonHelper.CompareString(_collationName, objectToCompare._collationName, options.UseCaseSensitiveMatching))
				{
					if ((!_collationName.Equals(this.Container.DefaultCollation, StringComparison.OrdinalIgnoreCase)) || (!objectToCompare._collationName.Equals(objectToCompare.Container.DefaultCollation, StringComparison.OrdinalIgnoreCase)))
					{
						if (currentDifferenceFields==null)
						{
							currentDifferenceFields=new List<SchemaDifferenceField>();
						}
						currentDifferenceFields.Add(new SchemaDifferenceField("CollationName", "collation_name", _collationName, objectToCompare._collationName, FieldDifferenceType.MainEntry));
						entriesAreEqual=false;
					}
				}
			}
			if (!options.IgnoreNullability)
			{
				if (_isNullable!=objectToCompare._isNullable)
				{
					if (currentDifferenceFields==null)
					{
						currentDifferenceFields=new List<SchemaDifferenceField>();
					}
					currentDifferenceFields.Add(new SchemaDifferenceField("IsNullable", "is_nullable", _isNullable.ToString(), objectToCompare._isNullable.ToString(), FieldDifferenceType.MainEntry));
					entriesAreEqual=false;
				}
			}
			if (_isUserDefined!=objectToCompare._isUserDefined)
			{
				if (currentDifferenceFields==null)
				{
					currentDifferenceFields=new List<SchemaDifferenceField>();
				}
				currentDifferenceFields.Add(new SchemaDifferenceField("IsUserDefined", "is_user_defined", _isUserDefined.ToString(), objectToCompare._isUserDefined.ToString(), FieldDifferenceType.MainEntry));
				entriesAreEqual=false;
			}
			if (_isTableType!=objectToCompare._isTableType)
			{
				if (currentDifferenceFields==null)
				{
					currentDifferenceFields=new List<SchemaDifferenceField>();
				}
				currentDifferenceFields.Add(new SchemaDifferenceField("IsTableType", "is_table_type", _isTableType.ToString(), objectToCompare._isTableType.ToString(), FieldDifferenceType.MainEntry));
				entriesAreEqual=false;
			}
			if (_isTableType)
			{
				List<SchemaDifferenceField> tableTypeDifferences=ComparisonHelper.CompareTableTypeColumns(this, objectToCompare, options);
				if (tableTypeDifferences.Count>0)
				{
					if (currentDifferenceFields==null)
					{
						currentDifferenceFields=new List<SchemaDifferenceField>();
					}
					currentDifferenceFields.AddRange(tableTypeDifferences);
					entriesAreEqual=false;
				}
				if (!ComparisonHelper.CompareTableTypeConstraints(this, objectToCompare, options))
				{
					if (currentDifferenceFields==null)
					{
						currentDifferenceFields=new List<SchemaDifferenceField>();
					}
					currentDifferenceFields.Add(new SchemaDifferenceField("Constraints", "Constraints", string.Empty, string.Empty, FieldDifferenceType.SubEntry));
					entriesAreEqual=false;
				}
			}
            if (IsMemoryOptimized != objectToCompare.IsMemoryOptimized)
            {
                if (currentDifferenceFields == null) 
                {
                    currentDifferenceFields = new List<SchemaDifferenceField>();
                }
                currentDifferenceFields.Add(new SchemaDifferenceField("IsMemoryOptimized", "is_memory_optimized", IsMemoryOptimized.ToString(), objectToCompare.IsMemoryOptimized.ToString(), FieldDifferenceType.MainEntry));
                entriesAreEqual = false;
            }
			differenceFields=currentDifferenceFields;
			return entriesAreEqual;
		} // End of IsEqualTo()
		#endregion // End of Comparison
		#region Dependencies
		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> returnedObjects=new List<SysEntry>();
				SysEntry referencedObject=Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
				if (referencedObject!=null)
				{
					returnedObjects.Add(referencedObject);
				}
				referencedObject=Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
				if (referencedObject!=null)
				{
					returnedObjects.Add(referencedObject);
				}
				if (IsTableType)
				{
					Dictionary<string, SysEntry> comparableObjects=new Dictionary<string, SysEntry>();
					foreach (SysColumn currentColumn in Columns)
					{
						foreach (SysEntry columnObject in currentColumn.ReferencedObjects)
						{
							if (columnObject.IsComparable)
							{
								string key=columnObject.Key;
								if (!comparableObjects.ContainsKey(key))
								{
									comparableObjects.Add(key, columnObject);
								}
							}
						}
					}
					returnedObjects.AddRange(comparableObjects.Values);
				}
				return returnedObjects;
			} // End of Get
		} // End of ReferencedObjectsInternal
		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
			} // End of Get
		} // End of ParentObjectInternal		
		#endregion // End of Dependencies
		#region SysEntry Implementation
		[XmlIgnore]
		public override int ObjectMajorId
		{
			get
			{
				return _userTypeID;
			}
		} // End of ObjectMajorId
		[XmlIgnore]
		public override int ObjectMinorId
		{
			get
			{
				return 0;
			}
		} // End of ObjectMinorId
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
			} // End of Get
		} // End of ParentObjectMajorId
		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get
			{
				return _schemaID;
			}
		} // End of ObjectSchemaId
		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get
			{
				return _principalID;
			} // End of Get
		} // End of ObjectPrincipalId		
		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get
			{
				return DatabaseObjectClass.Type;
			}
		} // End of ObjectClass
		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return DatabaseObjectSubClass.Type;
			}
		} // End of ObjectSubClass
		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2000;
			}
		} // End of MinimumCompatibilitLevel
        public override bool IsTransactable(DatabaseServerVersion serverVersion) 
        {
            // Memory optimized table types cannot be created within a user transaction. 
            return !IsMemoryOptimized;
        }
        public override string NonTransactableDescription 
        {
            get 
            {
                return Strings.SysType_Memory_optimized_table_types_cannot_be_created_within_a_transaction;
            }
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
				return "User Defined Type";
			} // End of Get
		} // End of RepresentativeNoun		
		[XmlIgnore]
		public override string RepresentativePlural
		{
			get
			{
				return "User Defined Types";
			} // End of Get
		} // End of RepresentativePlural		
		[XmlIgnore]
		public override Image Icon
		{
			get
			{
				return Resources.SysType;
			}
		} // End of Icon
		[XmlIgnore]
		public override bool IsComparable
		{
			get
			{
				return _isUserDefined;
			}
		} // End of IsComparable
		[XmlIgnore]
		public override bool HasOwner
		{
			get
			{
				return true;
			} // End of Get
		} // End of HasOwner
		[XmlIgnore]
		public override bool IsSchemaScoped
		{
			get
			{
				return true;
			} // End of Get
		} // End of IsSchemaScoped		
		#endregion // End of SysEntry Implementation
		[Localizable(false)]
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options==null)
			{
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
			}
			StringBuilder returnedScript=new StringBuilder(256);
			List<ScriptGenerationWarning> warnings=new List<ScriptGenerationWarning>(0);
			switch (generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					returnedScript.Append("DROP TYPE ").Append(ObjectSchemaName.DelimitSqlIdentifier()).Append(".").Append(_name.DelimitSqlIdentifier());
					break;
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					returnedScript.Append("CREATE TYPE ").Append(ObjectSchemaName.DelimitSqlIdentifier()).Append(".").AppendLine(_name.DelimitSqlIdentifier());
					if (!_isTableType)
					{
						string systemTypeName=Container.GetClassedObjectName(DatabaseObjectClass.Type, _systemTypeID);
						returnedScript.Append("FROM ").Append(systemTypeName.DelimitSqlIdentifier()).Append(" ");
						switch (systemTypeName.ToLowerInvariant())
						{
							case "char":
							case "binary":
								returnedScript.Append("(").Append(_maxLength.ToString(CultureInfo.InvariantCulture)).Append(") ");
								break;
							case "nchar":
								int charLength=_maxLength/2;
								returnedScript.Append("(").Append(charLength.ToString(CultureInfo.InvariantCulture)).Append(") ");
								break;
							case "varchar":
							case "varbinary":
								if (_maxLength==-1)
								{
									if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2005))
									{
										returnedScript.Append("(MAX) ");
									}
									else
									{
										warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(CultureInfo.CurrentCulture, Strings.SysType_MAX_data_types_only_supported_in_SQL_Server_2005_or_higher__8000_used_as_object_length_for_non_unicode_user_type__0__, ObjectDesriptiveName), this));
										returnedScript.Append("(8000) ");
									}
								}
								else
								{
									returnedScript.Append("(").Append(_maxLength.ToString(CultureInfo.InvariantCulture)).Append(") ");
								}
								break;
							case "nvarchar":
								if (_maxLength==-1)
								{
									if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2005))
									{
										returnedScript.Append("(MAX) ");
									}
									else
									{
										warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(CultureInfo.CurrentCulture, Strings.SysType_MAX_data_types_only_supported_in_SQL_Server_2005_or_higher__4000_used_as_object_length_for_unicode_user_type__0__, ObjectDesriptiveName), this));
										returnedScript.Append("(4000) ");
									}
								}
								else
								{
									int unicodeLength=_maxLength/2;
									returnedScript.Append("(").Append(unicodeLength.ToString(CultureInfo.InvariantCulture)).Append(") ");
								}
								break;
							case "decimal":
							case "numeric":
								returnedScript.Append("(").Append(_precision.ToString(CultureInfo.InvariantCulture)).Append(", ").Append(_scale.ToString(CultureInfo.InvariantCulture)).Append(") ");
								break;
							case "xml":
								if (VersionHelper.IsLowerThan(serverVersion, DatabaseServerVersion.SqlServer2005))
								{
									warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(CultureInfo.CurrentCulture, Strings.SysType_XML_data_types_only_supported_in_SQL_Server_2005_or_higher__varchar__8000__used_as_data_type_for_xml_user_type__0__, ObjectDesriptiveName), this));
									returnedScript.Length-=systemTypeName.DelimitSqlIdentifier().Length+1;
									returnedScript.Append("[varchar] (8000) ");
								}
								break;
						}
						returnedScript.Append(_isNullable?"NULL":"NOT NULL");
					}
					else
					{
						IEnumerable<SysColumn> columns=Container.GetColumnsForObject(_typeTableObjectID);
						var checkConstraints=new List<SysCheckConstraint>();
						SysPrimaryKeyConstraint primaryKeyConstraint=null;
						var uniqueConstraints=new List<SysUniqueConstraint>();
						bool uniqueConstraintIsTablePrimary=false;
						foreach (SysConstraint typeConstraint in Constraints)
						{
							if(typeConstraint is SysCheckConstraint)
							{
								var checkConstraint=typeConstraint as SysCheckConstraint;
								checkConstraints.Add(checkConstraint);
							}
							if(typeConstraint is SysPrimaryKeyConstraint)
							{
								primaryKeyConstraint=typeConstraint as SysPrimaryKeyConstraint;
							}
							if(typeConstraint is SysUniqueConstraint)
							{
								var uniqueConstraint=typeConstraint as SysUniqueConstraint;
								uniqueConstraints.Add(uniqueConstraint);
							}
						}
						if(primaryKeyConstraint!=null && primaryKeyConstraint.PrimaryKeyConstraintColumns.Count==1)
						{
							uniqueConstraintIsTablePrimary=true;
						}
						bool isFirstRow=true;
						returnedScript.AppendLine("AS TABLE (");
						foreach(SysColumn currentTableColumn in columns)
						{
							if(!isFirstRow)
							{
								returnedScript.AppendLine(",");
							}
							else
							{
								isFirstRow=false;
							}
							returnedScript.Append("  ").Append(currentTableColumn.Name.DelimitSqlIdentifier()).Append(" ");
							bool dummyFlag;
							returnedScript.Append(currentTableColumn.DescribeDataType(options, serverVersion, warnings, false, false, false, false, false, false, out dummyFlag));
							if(uniqueConstraintIsTablePrimary && primaryKeyConstraint.PrimaryKeyConstraintColumns[0].ColumnID==currentTableColumn.ColumnID)
							{
								returnedScript.Append(" PRIMARY KEY");
								SysIndexObject primaryKeyIndex=Container.GetIndex(_typeTableObjectID, primaryKeyConstraint.UniqueIndexID);
								if(primaryKeyIndex is SysIndex)
								{
									var typedPrimaryKeyIndex=primaryKeyIndex as SysIndex;
									returnedScript.Append(typedPrimaryKeyIndex.IsClustered?" CLUSTERED":" NONCLUSTERED");
								}
							}
							if(currentTableColumn.DefaultObjectID>0)
							{
								SysEntry defaultConstraintEntry=Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, currentTableColumn.DefaultObjectID);
								if(defaultConstraintEntry is SysDefaultConstraint)
								{
									var typedDefaultEntry=defaultConstraintEntry as SysDefaultConstraint;
									returnedScript.Append(" DEFAULT (").Append(typedDefaultEntry.Definition.RemoveEqualisedBrackets(false)).Append(")");
								}
							}
							SysColumn innerColumn=currentTableColumn;
							foreach(SysCheckConstraint currentCheckConstraint in checkConstraints.Where(checkConstraint => checkConstraint.ParentColumnID==innerColumn.ColumnID))
							{
								returnedScript.Append(" CHECK (").Append(currentCheckConstraint.Definition.RemoveEqualisedBrackets(false)).Append(")");
							}
						}
						if(!uniqueConstraintIsTablePrimary && primaryKeyConstraint!=null)
						{
							if(!isFirstRow)
							{
								returnedScript.AppendLine(",");
							}
							else
							{
								isFirstRow=false;
							}
							returnedScript.Append("  PRIMARY KEY");
							SysIndexObject primaryKeyIndex=Container.GetIndex(_typeTableObjectID, primaryKeyConstraint.UniqueIndexID);
							if(primaryKeyIndex is SysIndex)
							{
								var typedPrimaryKeyIndex=primaryKeyIndex as SysIndex;
								returnedScript.Append(typedPrimaryKeyIndex.IsClustered?" CLUSTERED":" NONCLUSTERED");
							}
							bool isFirstColumn=true;
							returnedScript.Append(" (");
							foreach(SysPrimaryKeyConstraintColumn currentConstraintColumn in primaryKeyConstraint.PrimaryKeyConstraintColumns)
							{
								if(!isFirstColumn)
								{
									returnedScript.Append(", ");
								}
								else
								{
									isFirstColumn=false;
								}
								returnedScript.Append(Container.GetColumnName(_typeTableObjectID, currentConstraintColumn.ColumnID).DelimitSqlIdentifier());
								if(!IsMemoryOptimized) returnedScript.Append(currentConstraintColumn.IsDescendingKey?" DESC":" ASC");
							}
							returnedScript.Append(")");
						}
						foreach(SysUniqueConstraint currentUniqueConstraint in uniqueConstraints)
						{
							if(!isFirstRow)
							{
								returnedScript.AppendLine(",");
							}
							else
							{
								isFirstRow=false;
							}
							returnedScript.Append("  UNIQUE");
							SysIndexObject currentUniqueConstraintIndex=Container.GetIndex(_typeTableObjectID, currentUniqueConstraint.UniqueIndexID);
							if(currentUniqueConstraintIndex is SysIndex)
							{
								var typedUniqueConstraintIndex=currentUniqueConstraintIndex as SysIndex;
								returnedScript.Append(typedUniqueConstraintIndex.IsClustered?" CLUSTERED":" NONCLUSTERED");
							}
							bool isFirstColumn=true;
							returnedScript.Append(" (");
							foreach(SysUniqueConstraintColumn currentUniqueConstraintColumn in currentUniqueConstraint.UniqueConstraintColumns)
							{
								if(!isFirstColumn)
								{
									returnedScript.Append(", ");
								}
								else
								{
									isFirstColumn=false;
								}
								returnedScript.Append(Container.GetColumnName(_typeTableObjectID, currentUniqueConstraintColumn.ColumnID).DelimitSqlIdentifier());
								if(!IsMemoryOptimized) returnedScript.Append(currentUniqueConstraintColumn.IsDescendingKey?" DESC":" ASC");
							}
							returnedScript.Append(")");
						}
						// annoyingly table check constraints don't know they belong to a table, and merely say they refer to
						// the object ID of the type
						foreach(SysCheckConstraint currentCheckConstraint in checkConstraints.Where(scc => scc.ParentColumnID==0))
						{
							if(!isFirstRow)
							{
								returnedScript.AppendLine(",");
							}
							else
							{
								isFirstRow=false;
							}
							returnedScript.Append("  CHECK (").Append(currentCheckConstraint.Definition.RemoveEqualisedBrackets(false)).Append(")");
						}
						returnedScript.Append(")");

						//MSFT Memory optimization
						if  (IsMemoryOptimized) 
						{
						    returnedScript.AppendLine().Append("WITH (MEMORY_OPTIMIZED = ON)");
						}
					}
					break;
			} // switch generationType
			return new ScriptStorage(new string[] {returnedScript.ToString()}, warnings, this, serverVersion, generationType);
		} // End of Script()
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder returnedSql=new StringBuilder(128);
			if (serverVersion==DatabaseServerVersion.SqlServer2000)
			{
				returnedSql.Append("SELECT * FROM [systypes] ");
				returnedSql.Append("WHERE ");
				returnedSql.Append("[name] = '").Append(_name.EscapeSqlQuotes()).Append("'");
			}
			else
			{
				returnedSql.Append("SELECT * FROM [sys].[types] ");
				returnedSql.Append("WHERE ");
				returnedSql.Append("[name] = '").Append(_name.EscapeSqlQuotes()).Append("'");
				returnedSql.Append(" AND [schema_id] = SCHEMA_ID('").Append(ObjectSchemaName.EscapeSqlQuotes()).Append("')");
			}
			return returnedSql.ToString();
		} // End of GetPresenceCheckSql()
		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				return ComparisonHelper.GetVersionForType(_userTypeID, Container);
			}
		}
	} // End of SysType
} // End of namespace
