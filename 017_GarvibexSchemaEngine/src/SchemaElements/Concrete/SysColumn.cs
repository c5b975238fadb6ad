using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Helper;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// Class representing a system column, as provided by the sys_columns catalog
	/// </summary>
	[GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysColumn : SysEntry, IComparable, IAttachableScopeEntry
	{
		#region Property storage

		private int _objectID;
		private string _name = string.Empty;
		private int _columnID;
		private int _userTypeID;
		private short _maxLength;
		private byte _precision;
		private byte _scale;
		private string _collationName = string.Empty;
		private bool _isNullable;
		private bool _isRowguidcol;
		private bool _isIdentity;
		private object _identitySeed;
		private object _identityIncrement;
		private bool _isComputed;
		private bool _isFilestream;
		private bool _isXmlDocument;
		private int _xmlCollectionID;
		private int _defaultObjectID;
		private int _ruleObjectID;
		private bool _isPersisted;
		private bool _isSparse;
		private bool _isColumnSet;
		private bool _isIDNotForReplication;
		private string _definition = string.Empty;

		#endregion

		#region Additional public properties

		/// <summary>
		/// Descriptive name of this schema entry
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override string ObjectDesriptiveName
		{
			get { return Container.GetQualifiedObjectName(ObjectMajorId, false) + "." + Name; }
		}

		/// <summary>
		/// Alter generation support
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override AlterGenerationSupport SupportsAlter
		{
			get { return AlterGenerationSupport.Extended; }
		}

		/// <summary>
		/// Determines whether this schema entry supports alteration of a database object, 
		/// </summary>
		/// <returns></returns>
		public override bool CanAlter(IList<Comparison.SchemaDifferenceField> differenceFields, SynchronizationDirection direction, out ScriptGenerationType alternateScriptGenerationType)
		{
			alternateScriptGenerationType = ScriptGenerationType.Alter;

			SysColumn sourceColumn = EquivalentObject as SysColumn;
			bool equivalentComputed = (sourceColumn != null) && sourceColumn.IsComputed;
			return !IsComputed && !equivalentComputed;
		}

		/// <summary>
		/// Returns the array of objects that reference this column
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		internal IEnumerable<SysEntry> ColumnReferencingExecutableObjects
		{
			get { return Container.GetExecutableColumnDependencies(_objectID, _columnID); }
		}

		/// <summary>
		/// Retrieves the type details
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		[Localizable(false)]
		public string DataTypeLength
		{
			get
			{
				var type = Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID) as SysType;

				if (type is SysType)
				{
					switch (type.Name.ToLowerInvariant())
					{
						case "char":
						case "binary":
						{
							return "(" + _maxLength.ToString(CultureInfo.InvariantCulture) + ")";
						}
						case "nchar":
						{
							int adjustedLength = _maxLength/2;
							return "(" + adjustedLength.ToString(CultureInfo.InvariantCulture) + ")";
						}
						case "varchar":
						case "varbinary":
						{
							if (_maxLength == -1)
							{
								return "(MAX)";
							}

							return "(" + _maxLength.ToString(CultureInfo.InvariantCulture) + ")";
						}
						case "nvarchar":
						{
							if (_maxLength == -1)
							{
								return "(MAX)";
							}

							int adjustedlength = _maxLength/2;
							return "(" + adjustedlength.ToString(CultureInfo.InvariantCulture) + ")";
						}
						case "decimal":
						case "numeric":
						{
							return "(" + _precision.ToString(CultureInfo.InvariantCulture) + ", " + _scale.ToString(CultureInfo.InvariantCulture) + ")";
						}
					}
				}

				return string.Empty;
			}
		}

		/// <summary>
		/// Description of data type
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public string DataTypeDescription
		{
			get
			{
				var warnings = new List<ScriptGenerationWarning>(0);

				bool isLargeValueType;

				return DescribeDataType(new GenerationOptions(), DatabaseServerVersion.SqlServer2016, warnings, false, false, false, false, false, true, out isLargeValueType);
			}
		}

		/// <summary>
		/// Outputs the equivalent type definition (excluding length) of this specific data type - eg bigint
		/// </summary>
		/// <param name="options">Generation options</param>
		/// <param name="targetVersion">Target database server connection</param>
		/// <param name="warnings">Warnings from the generation process</param>
		/// <param name="inhibitCollation">Indicates whether a collation specifier should be suppressed</param>
		/// <param name="forAlteration">true to indicate that the description is being used in an ALTER COLUMN statement; otherwise, false</param>
		/// <param name="excludeXmlCollectionSpecifier">true to exclude the XML collection specifier (for emission pre-xsd); otherwise, false</param>
		/// <param name="forStorage">true to indicate that the description is being used for non-descriptive storage purposes; otherwise, false</param>
		/// <param name="forClrTypeStorage">true to indicate that the description is being used for clr type storage storage purposes; otherwise, false</param>
		/// <param name="forDescriptionOnly">true to indicate that the description is being used for descriptive purposes; otherwise, false</param>
		/// <param name="isLargeValueType">Indicates whether the resulting type is a large value type - eg varchar(max), varbinary(max), image etc</param>
		/// <returns>Description of the data type</returns>
		[Localizable(false)]
		public string DescribeDataType(GenerationOptions options, DatabaseServerVersion targetVersion, List<ScriptGenerationWarning> warnings, bool inhibitCollation, bool forAlteration, bool excludeXmlCollectionSpecifier, bool forStorage, bool forClrTypeStorage, bool forDescriptionOnly, out bool isLargeValueType)
		{
			isLargeValueType = false;

			if (warnings == null)
			{
				throw new ArgumentException("Warnings cannot be null", "warnings");
			}

			if (_isComputed && !IsMasked)
			{
				if (_isPersisted)
				{
					if (targetVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
					{
						return "AS " + _definition.RemoveEqualisedBrackets(false) + " PERSISTED";
					}

					warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, string.Format(CultureInfo.CurrentCulture, Strings.SysColumn_PERSISTED_only_supported_on_computed_columns_in_SQL_Server_2005_or_higher__Property_not_specified_for_column__0__, ObjectDesriptiveName), this));
					return "AS " + _definition.RemoveEqualisedBrackets(false);
				}

				return "AS " + _definition.RemoveEqualisedBrackets(false);
			}

			if (_isColumnSet)
			{
				if (targetVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2008))
				{
					return "[xml] COLUMN_SET FOR ALL_SPARSE_COLUMNS";
				}
			}

			if (_isColumnSet)
			{
				warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(CultureInfo.CurrentCulture, Strings.SysColumn_FOR_ALL_SPARSE_COLUMNS_columns_only_supported_in_SQL_Server_2008_or_higher__Property_not_specified_for_column__0__, ObjectDesriptiveName), this));
			}

			var sb = new StringBuilder(128);

			SysEntry sourceType = Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID);

			bool udt = false;

			if (sourceType is SysType)
			{
				var type = (SysType) sourceType;
				udt = type.IsUserDefined;

				if ((options.ReplaceUserDefinedSqlTypesWithBaseTypes) && (type.IsUserDefined))
				{
					SysEntry baseType = Container.GetClassedObject(DatabaseObjectClass.Type, type.SystemTypeID);

					if (baseType is SysType)
					{
						type = (SysType) baseType;
					}
				}

				if (type.IsUserDefined)
				{
					sb.Append(type.ObjectSchemaName.DelimitSqlIdentifier());
					sb.Append(".");
				}
				sb.Append(type.Name.DelimitSqlIdentifier());
				sb.Append(" ");

				string name = type.Name.ToLowerInvariant();

				switch (name)
				{
					case "char":
					case "binary":
					{
						sb.Append("(");
						sb.Append(_maxLength.ToString(CultureInfo.InvariantCulture));
						sb.Append(") ");
						break;
					}
					case "nchar":
					{
						int adjustedLength = _maxLength/2;

						sb.Append("(");
						sb.Append(adjustedLength.ToString(CultureInfo.InvariantCulture));
						sb.Append(") ");
						break;
					}
					case "varchar":
					case "varbinary":
					{
						if (_maxLength == -1)
						{
							isLargeValueType = true;

							if (targetVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
							{
								sb.Append("(MAX) ");

								if ((name == "varbinary") && (_isFilestream) && (forStorage == false))
								{
									if ((targetVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2008)) && (!options.IsAzureTarget))
									{
										sb.Append("FILESTREAM ");
									}
									else
									{
										warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(CultureInfo.CurrentCulture, Strings.SysColumn_FILESTREAM_columns_only_supported_in_SQL_Server_2008_or_higher__Property_not_specified_for_column__0__, ObjectDesriptiveName), this));
									}
								}
							}
							else
							{
								if ((_isFilestream) && (!forStorage))
								{
									warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(CultureInfo.CurrentCulture, Strings.SysColumn_FILESTREAM_columns_only_supported_in_SQL_Server_2008_or_higher__Property_not_specified_for_column__0__, ObjectDesriptiveName), this));
								}

								warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(CultureInfo.CurrentCulture, Strings.SysColumn_MAX_data_types_only_supported_in_SQL_Server_2005_or_higher__8000_used_as_object_length_for_non_unicode_column__0__, ObjectDesriptiveName), this));
								sb.Append("(8000) ");
							}

							break;
						}

						sb.Append("(");
						sb.Append(_maxLength.ToString(CultureInfo.InvariantCulture));
						sb.Append(") ");
						break;
					}
					case "nvarchar":
					{
						if (_maxLength == -1)
						{
							isLargeValueType = true;

							if (targetVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
							{
								sb.Append("(MAX) ");
							}
							else
							{
								warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(CultureInfo.CurrentCulture, Strings.SysColumn_MAX_data_types_only_supported_in_SQL_Server_2005_or_higher__4000_used_as_object_length_for_unicode_column__0__, ObjectDesriptiveName), this));
								sb.Append("(4000) ");
							}

							break;
						}

						int adjustedLength = _maxLength/2;

						sb.Append("(");
						sb.Append(adjustedLength.ToString(CultureInfo.InvariantCulture));
						sb.Append(") ");
						break;
					}
					case "decimal":
					case "numeric":
					{
						sb.Append("(");
						sb.Append(_precision.ToString(CultureInfo.InvariantCulture));
						sb.Append(", ");
						sb.Append(_scale.ToString(CultureInfo.InvariantCulture));
						sb.Append(") ");
						break;
					}
					case "xml":
					{
						isLargeValueType = true;

						if (targetVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
						{
							if ((_xmlCollectionID > 0) && (!excludeXmlCollectionSpecifier) && (!forStorage))
							{
								SysEntry xmlCollection = Container.GetClassedObject(DatabaseObjectClass.XmlSchemaCollection, _xmlCollectionID);

								if (xmlCollection is SysXmlSchemaCollection)
								{
									sb.Append((_isXmlDocument) ? "(DOCUMENT " : "(CONTENT ");
									sb.Append(xmlCollection.ObjectQualifiedName);
									sb.Append(") ");
								}
							}
						}
						else
						{
							warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(CultureInfo.CurrentCulture, Strings.SysColumn_XML_data_types_only_supported_in_SQL_Server_2005_or_higher__varchar__8000__used_as_data_type_for_xml_column__0__, ObjectDesriptiveName), this));
							sb.Length = 0;
							sb.Append("[varchar] (8000) ");
						}

						break;
					}
					case "image":
					case "text":
					case "ntext":
					{
						isLargeValueType = true;
						break;
					}
				}
			}
			else if (sourceType is SysAssemblyType)
			{
				if (_maxLength == -1)
				{
					isLargeValueType = true;
				}

				if (forClrTypeStorage == false)
				{
					var type = (SysAssemblyType) sourceType;

					string schemaName = type.ObjectSchemaName;

					if (!string.Equals(schemaName, "sys", StringComparison.OrdinalIgnoreCase))
					{
						sb.Append(schemaName.DelimitSqlIdentifier());
						sb.Append(".");
					}
					sb.Append(type.ObjectName.DelimitSqlIdentifier());
					sb.Append(" ");
				}
				else
				{
					sb.Append("[nvarchar] (MAX) ");
				}
			}
			else
			{
				warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Critical, string.Format(CultureInfo.CurrentCulture, Strings.SysColumn_Couldn_t_generate_type_specification_for_column__0__, ObjectDesriptiveName), this));
				return string.Empty;
				// Abort with a critical warning
			}

			if (_isIdentity && forAlteration == false && !forStorage)
			{
				if ((_identitySeed != null) && (_identityIncrement != null))
				{
					// Seed and increment values can both be null if the identity is defined as WITH NOT FOR REPLICATION
					sb.Append("IDENTITY (");
					sb.Append(_identitySeed);
					sb.Append(", ");
					sb.Append(_identityIncrement);
					sb.Append(") ");
				}
				else
				{
					sb.Append("IDENTITY ");
				}

				if (_isIDNotForReplication)
				{
					sb.Append("NOT FOR REPLICATION ");
				}
			}

			if (_isRowguidcol && !forStorage)
			{
				sb.Append("ROWGUIDCOL ");
			}

			if ((!string.IsNullOrEmpty(_collationName)) && (!udt) && (inhibitCollation == false))
			{
				if ((options.AlwaysSpecifyCollation || !string.Equals(_collationName, Container.Data.DatabaseCollationName, StringComparison.OrdinalIgnoreCase)) && !forStorage)
				{
					sb.Append("COLLATE ");
					sb.Append(_collationName);
					sb.Append(" ");
				}
			}

			if (_isSparse && !forStorage)
			{
				if (targetVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2008))
				{
					sb.Append("SPARSE ");
				}
				else
				{
					warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(CultureInfo.CurrentCulture, Strings.SysColumn_SPARSE_columns_only_supported_in_SQL_Server_2008_or_higher__Property_not_specified_for_column__0__, ObjectDesriptiveName), this));
				}
			}
			
			// MASKED clause
			if (IsMasked)
			{
				if (forDescriptionOnly)
				{
					sb.Append("MASKED ");
				}
				else
				{
				    if (targetVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2016))
				    {
				        sb.Append("MASKED WITH (FUNCTION = '").Append(this.MaskingFunction.Replace("'", "''")).Append("') ");
				    }
				    else
				    {
				        warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, string.Format(CultureInfo.CurrentCulture, Strings.SysColumn_DescribeDataType_MASKED_WITH_only_supported_in_SQL_Server_2016_or_higher__Property_not_specified_for_column__0__, ObjectDesriptiveName), this));
				    }
				}
			}

			// Temporal table clauses
			if (!forStorage && !forClrTypeStorage)
			{
				SysTable table = ParentObject as SysTable;

				if (table != null)
				{
					// Start column or end column
					if ((table.PeriodStartColumnId == this.ColumnID) || (table.PeriodEndColumnId == this.ColumnID))
					{
						if (forDescriptionOnly)
						{
							sb.Append("GENERATED ALWAYS ");
						}
						else
						{
							if (targetVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2016))
							{
								sb.Append("GENERATED ALWAYS AS ROW ");
								sb.Append((table.PeriodStartColumnId == this.ColumnID) ? "START " : "END ");

								if (IsHidden)
								{
									sb.Append("HIDDEN ");
								}
							}
							else
							{
								warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, string.Format(CultureInfo.CurrentCulture, Strings.SysColumn_DescribeDataType_GENERATED_ALWAYS_only_supported_in_SQL_Server_2016_or_higher__Property_not_specified_for_column__0__, ObjectDesriptiveName), this));
							}
						}
					}
				}
			}

			// ENCRYPTED WITH clause (type column)
			if (EncryptionType != EncryptionType.None)
			{
				if (forDescriptionOnly)
				{
					sb.Append(" ENCRYPTED");
				}
				else
				{
					if (targetVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2016))
					{
						SysEntry cek = Container.GetClassedObject(DatabaseObjectClass.ColumnEncryptionKey, this.ColumnEncryptionKeyId);

						if (cek != null)
						{
							sb.Append(" ENCRYPTED WITH (")
								.Append("COLUMN_ENCRYPTION_KEY = ")
								.Append(cek.ObjectQualifiedName)
								.Append(", ")
								.Append("ENCRYPTION_TYPE = ")
								.Append(this.EncryptionType == Enumerations.SchemaElements.EncryptionType.Deterministic ? "DETERMINISTIC" : "RANDOMIZED")
								.Append(", ")
								.Append("ALGORITHM = 'AEAD_AES_256_CBC_HMAC_SHA_256')");
						}
					}
					else
					{
						warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, string.Format(CultureInfo.CurrentCulture, Strings.SysColumn_DescribeDataType_ENCRYPTED_WITH_only_supported_in_SQL_Server_2016_or_higher__Property_not_specified_for_column__0__, ObjectDesriptiveName), this));
					}
				}
			}

			if (_isNullable | forStorage)
			{
				sb.Append("NULL");
			}
			else
			{
				sb.Append("NOT NULL");
			}

			return sb.ToString();
		}

		/// <summary>
		/// Determines whether this column is a large object (LOB) column, holding data which can be arbitrarily large (eg filestream varbinary(max) columns, or xml columns)
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		[Localizable(false)]
		public bool IsLobColumn
		{
			get
			{
				SysEntry sourceType = Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID);

				if (sourceType is SysType)
				{
					var type = (SysType) sourceType;

					if (type.IsUserDefined)
					{
						if (type.IsLobType)
						{
							return true;
						}

						// See if the actual underlying base type is a LOB
						SysEntry baseType = Container.GetClassedObject(DatabaseObjectClass.Type, type.SystemTypeID);

						if (baseType is SysType)
						{
							type = (SysType) baseType;
						}
					}

					if (type.IsLobType)
					{
						return true;
					}

					if ((string.Equals(type.Name, "varchar", StringComparison.OrdinalIgnoreCase) || string.Equals(type.Name, "nvarchar", StringComparison.OrdinalIgnoreCase) || string.Equals(type.Name, "varbinary", StringComparison.OrdinalIgnoreCase)) && _maxLength == -1)
					{
						return true;
					}
				}

				return false;
			}
		}

		/// <summary>
		/// Gets the corresponding .Net type
		/// </summary>
		/// <returns></returns>
		public Type GetNetType()
		{
			var type = Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID) as SysType;

			if (type != null)
			{
				return type.GetNetType();
			}

			return null;
		}
		
		/// <summary>
		/// Data type name
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public string DataTypeName
		{
			get { return Container.GetClassedObjectName(DatabaseObjectClass.Type, _userTypeID); }
		}

		/// <summary>
		/// Gets the equivalent object in a specified schema container
		/// </summary>
		/// <param name="container">Container for which to find equivalent structure</param>
		/// <param name="options">Options governing the comparison</param>
		/// <returns>Equivalent object or Null if not found</returns>
		internal override SysEntry GetObjectByEquivalentInternal(SchemaContainer container, ComparisonOptions options)
		{
			SysEntry matchingObject = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, this.ObjectMajorId).GetObjectByEquivalent(container, options);

			if (matchingObject == null)
			{
				return null;
			}

			return container.GetColumnsForObject(matchingObject).FirstOrDefault(sc => string.Equals(sc.Name, this.Name, options.UseCaseSensitiveMatching ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase));
		}

		#endregion Additional public properties

		#region IComparable Members

		/// <summary>
		/// Compares this instance with a specified object, indicating whether the instance should be sorted before, after, or in the same position as the other object in a sorted list
		/// </summary>
		/// <param name="obj">Object to compare</param>
		/// <returns>Sort order</returns>
		public int CompareTo(object obj)
		{
			if (obj is SysColumn)
			{
				var target = obj as SysColumn;
				return _columnID.CompareTo(target._columnID);
			}

			throw new ArgumentException("Cannot compare SysColumn with a non SysColumn object", "obj");
		}

		#endregion

		#region Public properties

		/// <summary>
		/// ObjectID
		/// </summary>
		public int ObjectID
		{
			get { return _objectID; }
			set { _objectID = value; }
		}

		/// <summary>
		/// Name
		/// </summary>
		public string Name
		{
			get { return _name; }
			set { _name = value; }
		}

		/// <summary>
		/// ColumnID
		/// </summary>
		public int ColumnID
		{
			get { return _columnID; }
			set { _columnID = value; }
		}

		/// <summary>
		/// UserTypeID
		/// </summary>
		public int UserTypeID
		{
			get { return _userTypeID; }
			set { _userTypeID = value; }
		}

		/// <summary>
		/// MaxLength
		/// </summary>
		public short MaxLength
		{
			get { return _maxLength; }
			set { _maxLength = value; }
		}

		/// <summary>
		/// Precision
		/// </summary>
		public byte Precision
		{
			get { return _precision; }
			set { _precision = value; }
		}

		/// <summary>
		/// Scale
		/// </summary>
		public byte Scale
		{
			get { return _scale; }
			set { _scale = value; }
		}

		/// <summary>
		/// CollationName
		/// </summary>
		public string CollationName
		{
			get { return _collationName; }
			set { _collationName = value; }
		}

		/// <summary>
		/// IsNullable
		/// </summary>
		public bool IsNullable
		{
			get { return _isNullable; }
			set { _isNullable = value; }
		}

		/// <summary>
		/// IsRowguidcol
		/// </summary>
		public bool IsRowguidcol
		{
			get { return _isRowguidcol; }
			set { _isRowguidcol = value; }
		}

		/// <summary>
		/// IsIdentity
		/// </summary>
		public bool IsIdentity
		{
			get { return _isIdentity; }
			set { _isIdentity = value; }
		}

		/// <summary>
		/// IdentitySeed
		/// </summary>
		public object IdentitySeed
		{
			get { return _identitySeed; }
			set { _identitySeed = value; }
		}

		/// <summary>
		/// IdentityIncrement
		/// </summary>
		public object IdentityIncrement
		{
			get { return _identityIncrement; }
			set { _identityIncrement = value; }
		}

		/// <summary>
		/// IsComputed
		/// </summary>
		public bool IsComputed
		{
			get { return _isComputed; }
			set { _isComputed = value; }
		}

		/// <summary>
		/// IsFilestream
		/// </summary>
		public bool IsFilestream
		{
			get { return _isFilestream; }
			set { _isFilestream = value; }
		}

		/// <summary>
		/// IsXmlDocument
		/// </summary>
		public bool IsXmlDocument
		{
			get { return _isXmlDocument; }
			set { _isXmlDocument = value; }
		}

		/// <summary>
		/// XmlCollectionID
		/// </summary>
		public int XmlCollectionID
		{
			get { return _xmlCollectionID; }
			set { _xmlCollectionID = value; }
		}

		/// <summary>
		/// DefaultObjectID
		/// </summary>
		public int DefaultObjectID
		{
			get { return _defaultObjectID; }
			set { _defaultObjectID = value; }
		}

		/// <summary>
		/// RuleObjectID
		/// </summary>
		public int RuleObjectID
		{
			get { return _ruleObjectID; }
			set { _ruleObjectID = value; }
		}

		/// <summary>
		/// IsPersisted
		/// </summary>
		public bool IsPersisted
		{
			get { return _isPersisted; }
			set { _isPersisted = value; }
		}

		/// <summary>
		/// IsSparse
		/// </summary>
		public bool IsSparse
		{
			get { return _isSparse; }
			set { _isSparse = value; }
		}

		/// <summary>
		/// IsColumnSet
		/// </summary>
		public bool IsColumnSet
		{
			get { return _isColumnSet; }
			set { _isColumnSet = value; }
		}

		/// <summary>
		/// IsIDNotForReplication
		/// </summary>
		public bool IsIDNotForReplication
		{
			get { return _isIDNotForReplication; }
			set { _isIDNotForReplication = value; }
		}

		/// <summary>
		/// Definition of the column
		/// </summary>
		public string Definition
		{
			get { return _definition; }
			set { _definition = value; }
		}

		/// <summary>
		/// If not null, the database in which the Column Encryption Key object is located. If null, the CEK is in the same database as the column (the normal case)
		/// </summary>
		public string ColumnEncryptionKeyDatabaseName
		{
			get;
			set;
		}

		/// <summary>
		/// ColumnEncryptionKeyID
		/// </summary>
		public int ColumnEncryptionKeyId
		{
			get;
			set;
		}

		/// <summary>
		/// EncryptionAlgorithmName
		/// </summary>
		public string EncryptionAlgorithmName
		{
			get;
			set;
		}

		/// <summary>
		/// EncryptionType
		/// </summary>
		public EncryptionType EncryptionType
		{
			get;
			set;
		}

		/// <summary>
		/// GeneratedAlwaysType
		/// </summary>
		public GeneratedAlwaysType GeneratedAlwaysType
		{
			get;
			set;
		}

		/// <summary>
		/// IsHidden
		/// </summary>
		public bool IsHidden
		{
			get;
			set;
		}

		/// <summary>
		/// IsMasked
		/// </summary>
		public bool IsMasked
		{
			get;
			set;
		}

		/// <summary>
		/// MaskingFunction
		/// </summary>
		public string MaskingFunction
		{
			get;
			set;
		}

		#endregion

		#region Constructors

		/// <summary>
		/// Creates a new instance of the object
		/// </summary>
		public SysColumn()
		{
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="sourceObject">Source object to copy from</param>
		public SysColumn(SysColumn sourceObject)
		{
			Container = sourceObject.Container;

			_objectID = sourceObject.ObjectID;
			_name = sourceObject.Name;
			_columnID = sourceObject.ColumnID;
			_userTypeID = sourceObject.UserTypeID;
			_maxLength = sourceObject.MaxLength;
			_precision = sourceObject.Precision;
			_scale = sourceObject.Scale;
			_collationName = sourceObject.CollationName;
			_isNullable = sourceObject.IsNullable;
			_isRowguidcol = sourceObject.IsRowguidcol;
			_isIdentity = sourceObject.IsIdentity;
			_identitySeed = sourceObject.IdentitySeed;
			_identityIncrement = sourceObject.IdentityIncrement;
			_isComputed = sourceObject.IsComputed;
			_isFilestream = sourceObject.IsFilestream;
			_isXmlDocument = sourceObject.IsXmlDocument;
			_xmlCollectionID = sourceObject.XmlCollectionID;
			_defaultObjectID = sourceObject.DefaultObjectID;
			_ruleObjectID = sourceObject.RuleObjectID;
			_isPersisted = sourceObject.IsPersisted;
			_isSparse = sourceObject.IsSparse;
			_isColumnSet = sourceObject.IsColumnSet;
			_isIDNotForReplication = sourceObject.IsIDNotForReplication;
			_definition = sourceObject.Definition;

			ColumnEncryptionKeyDatabaseName = sourceObject.ColumnEncryptionKeyDatabaseName;
			ColumnEncryptionKeyId = sourceObject.ColumnEncryptionKeyId;
			EncryptionAlgorithmName = sourceObject.EncryptionAlgorithmName;
			EncryptionType = sourceObject.EncryptionType;
			GeneratedAlwaysType = sourceObject.GeneratedAlwaysType;
			IsHidden = sourceObject.IsHidden;
			IsMasked = sourceObject.IsMasked;
			MaskingFunction = sourceObject.MaskingFunction;
		}

		/// <summary>
		/// Creates a new instance of the object from the specified data reader
		/// </summary>
		/// <param name="DataReader">Data reader to use</param>
		private SysColumn(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}

		/// <summary>
		/// Initializes this object from the given data reader
		/// </summary>
		/// <param name="dataReader">Data reader to use</param>
		/// <returns>true if there was no data in the reader, otherwise false</returns>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0))
			{
				_objectID = dataReader.GetInt32(0);
			}
			if (!dataReader.IsDBNull(1))
			{
				_name = dataReader.GetString(1);
			}
			if (!dataReader.IsDBNull(2))
			{
				_columnID = dataReader.GetInt32(2);
			}
			if (!dataReader.IsDBNull(3))
			{
				_userTypeID = dataReader.GetInt32(3);
			}
			if (!dataReader.IsDBNull(4))
			{
				_maxLength = dataReader.GetInt16(4);
			}
			if (!dataReader.IsDBNull(5))
			{
				_precision = dataReader.GetByte(5);
			}
			if (!dataReader.IsDBNull(6))
			{
				_scale = dataReader.GetByte(6);
			}
			if (!dataReader.IsDBNull(7))
			{
				_collationName = dataReader.GetString(7);
			}
			if (!dataReader.IsDBNull(8))
			{
				_isNullable = dataReader.GetBoolean(8);
			}
			if (!dataReader.IsDBNull(9))
			{
				_isRowguidcol = dataReader.GetBoolean(9);
			}
			if (!dataReader.IsDBNull(10))
			{
				_isIdentity = dataReader.GetBoolean(10);
			}
			if (!dataReader.IsDBNull(11))
			{
				_identitySeed = dataReader.GetValue(11);
			}
			if (!dataReader.IsDBNull(12))
			{
				_identityIncrement = dataReader.GetValue(12);
			}
			if (!dataReader.IsDBNull(13))
			{
				_isComputed = dataReader.GetBoolean(13);
			}
			if (!dataReader.IsDBNull(14))
			{
				_isFilestream = dataReader.GetBoolean(14);
			}
			if (!dataReader.IsDBNull(15))
			{
				_isXmlDocument = dataReader.GetBoolean(15);
			}
			if (!dataReader.IsDBNull(16))
			{
				_xmlCollectionID = dataReader.GetInt32(16);
			}
			if (!dataReader.IsDBNull(17))
			{
				_defaultObjectID = dataReader.GetInt32(17);
			}
			if (!dataReader.IsDBNull(18))
			{
				_ruleObjectID = dataReader.GetInt32(18);
			}
			if (!dataReader.IsDBNull(19))
			{
				_isPersisted = dataReader.GetBoolean(19);
			}
			if (!dataReader.IsDBNull(20))
			{
				_isSparse = dataReader.GetBoolean(20);
			}
			if (!dataReader.IsDBNull(21))
			{
				_isColumnSet = dataReader.GetBoolean(21);
			}
			if (!dataReader.IsDBNull(22))
			{
				_isIDNotForReplication = dataReader.GetBoolean(22);
			}
			if (!dataReader.IsDBNull(23))
			{
				_definition = dataReader.GetString(23);
			}

			ColumnEncryptionKeyDatabaseName = dataReader.GetStringIfAvailable(24);
			ColumnEncryptionKeyId = dataReader.GetInt32IfAvailable(25);
			EncryptionAlgorithmName = dataReader.GetStringIfAvailable(26);
			EncryptionType = (EncryptionType)dataReader.GetInt32IfAvailable(27);
			GeneratedAlwaysType = (GeneratedAlwaysType)dataReader.GetByteIfAvailable(28);
			IsHidden = dataReader.GetBooleanIfAvailable(29);
			IsMasked = dataReader.GetBooleanIfAvailable(30);
			MaskingFunction = dataReader.GetStringIfAvailable(31);

			return (!dataReader.Read());
		}

		#endregion

		#region Comparison

		/// <summary>
		/// Compares this entry to another entry, and returns whether they are equal and, if not, an array of differences
		/// </summary>
		/// <param name="entry">Entry to compare</param>
		/// <param name="options">Options governing the comparison</param>
		/// <param name="additionalDifferences">Additional differences queued by source/target objects</param>
		/// <param name="differenceFields">Array of specific fields that are different</param>
		/// <returns>true if entries are equal, otherwise false</returns>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (entry is SysColumn == false)
			{
				differenceFields = null;
				return false;
			}

			var targetEntry = entry as SysColumn;
			List<SchemaDifferenceField> differences = null;
			bool equal = true;

			if (!(_isComputed && targetEntry._isComputed))
			{
				string thisName = Container.GetClassedObjectName(DatabaseObjectClass.Type, _userTypeID);
				string thatName = targetEntry.Container.GetClassedObjectName(DatabaseObjectClass.Type, targetEntry._userTypeID);

				if (!ComparisonHelper.CompareString(thisName, thatName, options.UseCaseSensitiveMatching))
				{
					if (differences == null)
					{
						differences = new List<SchemaDifferenceField>();
					}

					differences.Add(new SchemaDifferenceField("UserTypeID", "user_type_id", thisName, thatName, FieldDifferenceType.MainEntry));
					equal = false;
				}

				if (!options.IgnoreMaxLength)
				{
					bool isLobType = false;
					SysEntry thisType = Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID);

					if (thisType is SysType)
					{
						var type = (SysType) thisType;
						isLobType = ((type.SystemTypeID == 34) || (type.SystemTypeID == 35) || (type.SystemTypeID == 99));
					}

					if ((_maxLength != targetEntry._maxLength) && !isLobType)
					{
						if (differences == null)
						{
							differences = new List<SchemaDifferenceField>();
						}

						differences.Add(new SchemaDifferenceField("MaxLength", "max_length", _maxLength.ToString(), targetEntry._maxLength.ToString(), FieldDifferenceType.MainEntry));
						equal = false;
					}
				}

				if (!options.IgnorePrecisionAndScale)
				{
					if (_precision != targetEntry._precision)
					{
						if (differences == null)
						{
							differences = new List<SchemaDifferenceField>();
						}

						differences.Add(new SchemaDifferenceField("Precision", "precision", _precision.ToString(), targetEntry._precision.ToString(), FieldDifferenceType.MainEntry));
						equal = false;
					}

					if (_scale != targetEntry._scale)
					{
						if (differences == null)
						{
							differences = new List<SchemaDifferenceField>();
						}

						differences.Add(new SchemaDifferenceField("Scale", "scale", _scale.ToString(), targetEntry._scale.ToString(), FieldDifferenceType.MainEntry));
						equal = false;
					}
				}

				if (!options.IgnoreCollations)
				{
					if (!ComparisonHelper.CompareString(_collationName, targetEntry._collationName, options.UseCaseSensitiveMatching))
					{
						if (!(_collationName.Equals(Container.DefaultCollation, StringComparison.OrdinalIgnoreCase) && targetEntry._collationName.Equals(targetEntry.Container.DefaultCollation, StringComparison.OrdinalIgnoreCase)))
						{
							if (differences == null)
							{
								differences = new List<SchemaDifferenceField>();
							}

							differences.Add(new SchemaDifferenceField("CollationName", "collation_name", _collationName, targetEntry._collationName, FieldDifferenceType.MainEntry));
							equal = false;
						}
					}
				}

				if (!options.IgnoreNullability)
				{
					if (_isNullable != targetEntry._isNullable)
					{
						if (differences == null)
						{
							differences = new List<SchemaDifferenceField>();
						}

						differences.Add(new SchemaDifferenceField("IsNullable", "is_nullable", _isNullable.ToString(), targetEntry._isNullable.ToString(), FieldDifferenceType.MainEntry));
						equal = false;
					}
				}

				if (!options.IgnoreRowGuidCol)
				{
					if (_isRowguidcol != targetEntry._isRowguidcol)
					{
						if (differences == null)
						{
							differences = new List<SchemaDifferenceField>();
						}

						differences.Add(new SchemaDifferenceField("IsRowguidcol", "is_rowguidcol", _isRowguidcol.ToString(), targetEntry._isRowguidcol.ToString(), FieldDifferenceType.MainEntry));
						equal = false;
					}
				}
			}

			if (_isComputed != targetEntry._isComputed)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}

				differences.Add(new SchemaDifferenceField("IsComputed", "is_computed", _isComputed.ToString(), targetEntry._isComputed.ToString(), FieldDifferenceType.MainEntry));
				equal = false;
			}

			if (_isFilestream != targetEntry._isFilestream)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}

				differences.Add(new SchemaDifferenceField("IsFilestream", "is_filestream", _isFilestream.ToString(), targetEntry._isFilestream.ToString(), FieldDifferenceType.MainEntry));
				equal = false;
			}

			if (_isXmlDocument != targetEntry._isXmlDocument)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}

				differences.Add(new SchemaDifferenceField("IsXmlDocument", "is_xml_document", _isXmlDocument.ToString(), targetEntry._isXmlDocument.ToString(), FieldDifferenceType.MainEntry));
				equal = false;
			}

			if (!options.IgnoreXmlSchemaCollectionProperties)
			{
				string thisName = Container.GetClassedObjectName(DatabaseObjectClass.XmlSchemaCollection, _xmlCollectionID);
				string thatName = targetEntry.Container.GetClassedObjectName(DatabaseObjectClass.XmlSchemaCollection, targetEntry._xmlCollectionID);

				if (!ComparisonHelper.CompareString(thisName, thatName, options.UseCaseSensitiveMatching))
				{
					if (differences == null)
					{
						differences = new List<SchemaDifferenceField>();
					}

					differences.Add(new SchemaDifferenceField("XmlCollectionID", "xml_collection_id", thisName, thatName, FieldDifferenceType.MainEntry));
					equal = false;
				}
			}

			if (!options.IgnoreComputedColumnPersistence)
			{
				if (_isPersisted != targetEntry._isPersisted)
				{
					if (differences == null)
					{
						differences = new List<SchemaDifferenceField>();
					}

					differences.Add(new SchemaDifferenceField("IsPersisted", "is_persisted", _isPersisted.ToString(), targetEntry._isPersisted.ToString(), FieldDifferenceType.MainEntry));
					equal = false;
				}
			}

			if (!options.IgnoreColumnSparsity)
			{
				if (_isSparse != targetEntry._isSparse)
				{
					if (differences == null)
					{
						differences = new List<SchemaDifferenceField>();
					}

					differences.Add(new SchemaDifferenceField("IsSparse", "is_sparse", _isSparse.ToString(), targetEntry._isSparse.ToString(), FieldDifferenceType.MainEntry));
					equal = false;
				}
			}

			if (_isColumnSet != targetEntry._isColumnSet)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}

				differences.Add(new SchemaDifferenceField("IsColumnSet", "is_column_set", _isColumnSet.ToString(), targetEntry._isColumnSet.ToString(), FieldDifferenceType.MainEntry));
				equal = false;
			}

			if (!options.IgnoreNotForReplication)
			{
				if (_isIDNotForReplication != targetEntry._isIDNotForReplication)
				{
					if (differences == null)
					{
						differences = new List<SchemaDifferenceField>();
					}

					differences.Add(new SchemaDifferenceField("IsIDNotForReplication", "is_id_not_for_replication", _isIDNotForReplication.ToString(), targetEntry._isIDNotForReplication.ToString(), FieldDifferenceType.MainEntry));
					equal = false;
				}
			}

			if ((!string.IsNullOrEmpty(_definition)) || (!string.IsNullOrEmpty(targetEntry._definition)))
			{
				if (ComparisonHelper.CompareText(_definition, targetEntry._definition, options, true, this, targetEntry))
				{
					if (differences == null)
					{
						differences = new List<SchemaDifferenceField>();
					}

					differences.Add(new SchemaDifferenceField("Definition", "definition", _definition, targetEntry._definition, FieldDifferenceType.MainEntry));
					equal = false;
				}
			}

			// Column encryption: Column encryption key database name
			if (!ComparisonHelper.CompareString(ColumnEncryptionKeyDatabaseName, targetEntry.ColumnEncryptionKeyDatabaseName, options.UseCaseSensitiveMatching))
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}

				differences.Add(new SchemaDifferenceField("ColumnEncryptionKeyDatabaseName", "column_encryption_key_database_name", this.ColumnEncryptionKeyDatabaseName, targetEntry.ColumnEncryptionKeyDatabaseName, FieldDifferenceType.MainEntry));
				equal = false;
			}

			// Column encryption: Column encryption key ID
			if (this.ColumnEncryptionKeyId != 0 || targetEntry.ColumnEncryptionKeyId != 0)
			{
				string thisCekName = Container.GetClassedObjectName(DatabaseObjectClass.ColumnEncryptionKey, this.ColumnEncryptionKeyId);
				string thatCekName = targetEntry.Container.GetClassedObjectName(DatabaseObjectClass.ColumnEncryptionKey, targetEntry.ColumnEncryptionKeyId);

				if (!ComparisonHelper.CompareString(thisCekName, thatCekName, options.UseCaseSensitiveMatching))
				{
					if (differences == null)
					{
						differences = new List<SchemaDifferenceField>();
					}

					differences.Add(new SchemaDifferenceField("ColumnEncryptionKeyId", "column_encryption_key_id", thisCekName, thatCekName, FieldDifferenceType.MainEntry));
					equal = false;
				}
			}

			// Column encryption: Encryption algorithm name
			if (!ComparisonHelper.CompareString(this.EncryptionAlgorithmName, targetEntry.EncryptionAlgorithmName, options.UseCaseSensitiveMatching))
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}

				differences.Add(new SchemaDifferenceField("EncryptionAlgorithmName", "encryption_algorithm_name", this.EncryptionAlgorithmName, targetEntry.EncryptionAlgorithmName, FieldDifferenceType.MainEntry));
				equal = false;
			}

			// Column encryption: Encryption type
			if (this.EncryptionType != targetEntry.EncryptionType)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}

				differences.Add(new SchemaDifferenceField("EncryptionType", "encryption_type", this.EncryptionType.ToString(), targetEntry.EncryptionType.ToString(), FieldDifferenceType.MainEntry));
				equal = false;
			}

			// Generated Always (temporal tables)
			if (this.GeneratedAlwaysType != targetEntry.GeneratedAlwaysType)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}

				differences.Add(new SchemaDifferenceField("GeneratedAlwaysType", "generated_always_type", this.GeneratedAlwaysType.ToString(), targetEntry.GeneratedAlwaysType.ToString(), FieldDifferenceType.MainEntry));
				equal = false;
			}

			if (this.IsHidden != targetEntry.IsHidden)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}

				differences.Add(new SchemaDifferenceField("IsHidden", "is_hidden", this.IsHidden.ToString(CultureInfo.CurrentCulture), targetEntry.IsHidden.ToString(CultureInfo.CurrentCulture), FieldDifferenceType.MainEntry));
				equal = false;
			}

			// Masked (2016 feature)
			if (this.IsMasked != targetEntry.IsMasked)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}

				differences.Add(new SchemaDifferenceField("IsMasked", "is_masked", this.IsMasked.ToString(CultureInfo.CurrentCulture), targetEntry.IsMasked.ToString(CultureInfo.CurrentCulture), FieldDifferenceType.MainEntry));
				equal = false;
			}

			if (!ComparisonHelper.CompareString(this.MaskingFunction ?? string.Empty, targetEntry.MaskingFunction ?? string.Empty, options.UseCaseSensitiveMatching))
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}

				differences.Add(new SchemaDifferenceField("MaskingFunction", "masking_function", this.MaskingFunction, targetEntry.MaskingFunction, FieldDifferenceType.MainEntry));
				equal = false;
			}

			differenceFields = differences;
			return equal;
		}

		/// <summary>
		/// Returns the array of objects referenced by this object
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				var references = new List<SysEntry>();

				// Object this is attached to
				SysEntry refObj = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);

				if (refObj != null)
				{
					references.Add(refObj);
				}

				// Type
				refObj = Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID);

				if (refObj != null)
				{
					references.Add(refObj);
				}

				// XML Schema Collection
				refObj = Container.GetClassedObject(DatabaseObjectClass.XmlSchemaCollection, _xmlCollectionID);

				if (refObj != null)
				{
					references.Add(refObj);
				}

				// Column encryption key
				refObj = Container.GetClassedObject(DatabaseObjectClass.ColumnEncryptionKey, this.ColumnEncryptionKeyId);

				if (refObj != null)
				{
					references.Add(refObj);
				}

				// FILESTREAM columns also depend on any rowguidcol and any unique/pk constraint on itself
				if (_isFilestream)
				{
					SysEntry parent = ParentObject;

					if (parent is SysTable)
					{
						var table = parent as SysTable;
						int rowguidColumnID = 0;

						foreach (SysColumn col in table.Columns)
						{
							if (col.IsRowguidcol)
							{
								references.Add(col);
								rowguidColumnID = col.ColumnID;
							}
						}

						foreach (SysConstraint constraint in table.Constraints)
						{
							if (constraint is SysPrimaryKeyConstraint)
							{
								var constr = constraint as SysPrimaryKeyConstraint;

								if ((constr.PrimaryKeyConstraintColumns.Count == 1) && (constr.PrimaryKeyConstraintColumns[0].ColumnID == rowguidColumnID))
								{
									references.Add(constr);
									break;
								}
							}
							else if (constraint is SysUniqueConstraint)
							{
								var constr = constraint as SysUniqueConstraint;

								if ((constr.UniqueConstraintColumns.Count == 1) && (constr.UniqueConstraintColumns[0].ColumnID == rowguidColumnID))
								{
									references.Add(constr);
								}

								break;
							}
						}
					}
				}

				return references;
			}
		}

		#endregion

		#region IScopeEntry members

		/// <summary>
		/// Parent object
		/// </summary>
		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get { return Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID); }
		}

		/// <summary>
		/// Object major ID
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override int ObjectMajorId
		{
			get { return _objectID; }
		}

		/// <summary>
		/// Object minor ID
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override int ObjectMinorId
		{
			get { return _columnID; }
		}

		/// <summary>
		/// DatabaseObject name
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override string ObjectName
		{
			get { return _name; }
		}

		/// <summary>
		/// Parent object major ID
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override int ParentObjectMajorId
		{
			get { return _objectID; }
		}

		/// <summary>
		/// Object schema ID
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get { return 0; }
		}

		/// <summary>
		/// Object principal ID
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get { return 0; }
		}

		/// <summary>
		/// Object class
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get { return DatabaseObjectClass.ObjectOrColumn; }
		}

		/// <summary>
		/// Object subclass
		/// </summary>
		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get { return DatabaseObjectSubClass.Column; }
		}

		/// <summary>
		/// Determines minimum compatibility level of this database object
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2000; }
		}

		/// <summary>
		/// Determines whether this object requires dependency checking
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get { return true; }
		}

		/// <summary>
		/// Determines whether specified object can participate in a given transaction
		/// </summary>
		/// <param name="serverVersion">Server version</param>
		/// <returns>True if object supports transactions, false otherwise</returns>
		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}

		/// <summary>
		/// Retrieves a representative noun for this database object ("Procedure", "User Type", "Contract")
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override string RepresentativeNoun
		{
			get { return "Column"; }
		}

		/// <summary>
		/// Retrieves a representative noun for this database object ("Procedure", "User Type", "Contract")
		/// when pluralized
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override string RepresentativePlural
		{
			get { return "Columns"; }
		}

		/// <summary>
		/// Retrieves the icon associated with this object
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override Image Icon
		{
			get { return Properties.Resources.SysColumn; }
		}

		/// <summary>
		/// Determines whether this entry supports comparison
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override bool IsComparable
		{
			get { return ((ParentObject != null) && (ParentObject.IsComparable)); }
		}

		/// <summary>
		/// Determines whether this object is scoped within an owner object
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override bool HasOwner
		{
			get { return (false); }
		}

		/// <summary>
		/// Determines whether this object is subject to schema scope
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override bool IsSchemaScoped
		{
			get { return false; }
		}

		#endregion

		#region Scripting methods

		/// <summary>
		/// Retrieve a script of the specified generation type for this object
		/// </summary>
		/// <param name="generationType">Type of generation</param>
		/// <param name="options">Script generation options</param>
		/// <param name="serverVersion">Type of server for which to generate the script</param>
		/// <returns>A script storage object representing the script</returns>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
			{
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
			}

			var sb = new StringBuilder(256);
			var warnings = new List<ScriptGenerationWarning>(0);

			SysEntry parentObject = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);

			if (parentObject is SysTable)
			{
				var parentTable = parentObject as SysTable;

				switch (generationType)
				{
					case ScriptGenerationType.Drop:
					case ScriptGenerationType.DropPostCreate:
					{
						sb.Append("ALTER TABLE ");
						sb.AppendLine(parentTable.ObjectQualifiedName);
						sb.Append("DROP COLUMN ");
						sb.Append(_name.DelimitSqlIdentifier());
						sb.Append(";");
						break;
					}
					case ScriptGenerationType.Create:
					case ScriptGenerationType.CreatePostRestore:
					{
						bool isLargeValueType;

						sb.Append("ALTER TABLE ");
						sb.AppendLine(parentTable.ObjectQualifiedName);
						sb.Append("ADD ");
						sb.Append(_name.DelimitSqlIdentifier());
						sb.Append(" ");
						sb.Append(DescribeDataType(options, serverVersion, warnings, false, false, false, false, false, false, out isLargeValueType));

						if (_defaultObjectID == 0 && !_isNullable)
						{
							warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, Strings.SysColumn_Addition_of_a_non_nullable_column_with_no_default_constraint_will_fail_if_data_exists_in_the_target_table_, this));
						}
						else if (!_isNullable)
						{
							SysEntry defaultObject = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _defaultObjectID);

							if (defaultObject is SysDefaultConstraint)
							{
								var defaultConstraint = defaultObject as SysDefaultConstraint;

								ScriptStorage defaultScript = defaultConstraint.Script(generationType, options, serverVersion, true);

								if (defaultScript.Scripts.Count > 0)
								{
									sb.AppendLine();
									sb.Append(defaultScript.Scripts[0]);
								}

								defaultConstraint.PreEmitted = true;

								if (defaultConstraint.EquivalentObject != null)
								{
									defaultConstraint.EquivalentObject.PreEmitted = true;
								}
							}
						}

						sb.Append(";");
						break;
					}
					case ScriptGenerationType.Alter:
					case ScriptGenerationType.AddXmlSchemaCollection:
					{
						bool isLargeValueType;

						sb.Append("ALTER TABLE ");
						sb.AppendLine(parentTable.ObjectQualifiedName);
						sb.Append("ALTER COLUMN ");
						sb.Append(_name.DelimitSqlIdentifier());
						sb.Append(" ");
						sb.Append(DescribeDataType(options, serverVersion, warnings, false, true, false, false, false, false, out isLargeValueType));
						sb.Append(";");
						break;
					}
					case ScriptGenerationType.RemoveXmlSchemaCollection:
					{
						sb.Append("ALTER TABLE ");
						sb.AppendLine(parentTable.ObjectQualifiedName);
						sb.Append("ALTER COLUMN ");
						sb.Append(_name.DelimitSqlIdentifier());
						sb.Append(" ");

						bool isLargeValueType;

						sb.Append(DescribeDataType(options, serverVersion, warnings, false, true, true, false, false, false, out isLargeValueType));
						sb.Append(";");
						break;
					}
				}
			}

			return new ScriptStorage(new[] { sb.ToString() }, warnings, this, serverVersion, generationType);
		}

		#endregion

		#region Presence testing

		/// <summary>
		/// Retrieves the presence check SQL for determining if this database object exists in a remote target
		/// </summary>
		/// <param name="serverVersion">Version of the target server being tested</param>
		/// <returns>String containing presence check SQL</returns>
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			var sb = new StringBuilder(128);

			if (serverVersion == DatabaseServerVersion.SqlServer2000)
			{
				sb.Append("SELECT * FROM [syscolumns] ");
				sb.Append("WHERE ");
				sb.Append("[name] = '");
				sb.Append(_name.EscapeSqlQuotes());
				sb.Append("'");
				sb.Append(" AND ");
				sb.Append("[id] = OBJECT_ID('");
				sb.Append(Container.GetQualifiedObjectName(_objectID).EscapeSqlQuotes());
				sb.Append("')");
			}
			else
			{
				sb.Append("SELECT * FROM [sys].[columns] ");
				sb.Append("WHERE ");
				sb.Append("[name] = '");
				sb.Append(_name.EscapeSqlQuotes());
				sb.Append("'");
				sb.Append(" AND ");
				sb.Append("[object_id] = OBJECT_ID('");
				sb.Append(Container.GetQualifiedObjectName(_objectID).EscapeSqlQuotes());
				sb.Append("')");
			}

			return sb.ToString();
		}

		#endregion Presence testing

		#region Introspection

		/// <summary>
		/// Determines the compatibility level of this database object
		/// </summary>
		/// <value></value>
		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				DatabaseServerVersion ver = ComparisonHelper.GetVersionForType(_userTypeID, Container);

				if (_isPersisted)
				{
					if (ver.IsLowerThan(DatabaseServerVersion.SqlServer2005))
					{
						ver = DatabaseServerVersion.SqlServer2005;
					}
				}

				if (_maxLength == -1)
				{
					if (ver.IsLowerThan(DatabaseServerVersion.SqlServer2005))
					{
						ver = DatabaseServerVersion.SqlServer2005;
					}
				}

				if (_isColumnSet || _isFilestream || _isSparse)
				{
					if (ver.IsLowerThan(DatabaseServerVersion.SqlServer2008))
					{
						ver = DatabaseServerVersion.SqlServer2008;
					}
				}

				return ver;
			}
		}

		#endregion
	}
}
