#pragma warning disable 162
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.IO;
using System.Text;
using System.Linq;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Exceptions;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Helper;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Comparison;
using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	[GeneratedCode("SchemaEngineCodeGenerator", "1")] 
	public sealed partial class SysParameter  : SysEntry , IComparable, IAttachableScopeEntry
	{
		[XmlIgnore]
		public override string ObjectDesriptiveName
		{
			get
			{
				if(!string.IsNullOrEmpty(_name))
				{
					return Container.GetQualifiedObjectName(_objectID, false) + "." + _name;
				}
				else
				{
					return String.Format(System.Globalization.CultureInfo.CurrentCulture, Properties.Strings.SysParameter__0___Return_value_, Container.GetQualifiedObjectName(_objectID, false));
				}				
			}
		}

		/// <summary>
		/// Sorted by parameter id
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public int CompareTo(object obj)
		{
			if (obj is SysParameter)
			{
				SysParameter p = obj as SysParameter;
				return _parameterID.CompareTo(p._parameterID);
			}
			throw new ArgumentException("Cannot compare SysParameter with a non SysParameter object", "obj");
		}

		[XmlIgnore]
		public string DataTypeDescription
		{
			get
			{
				//In some render generation scenarios, alias (UDT) types are unretrievable due to
				//deserialization errors. To combat this, we need to render control back to the caller.
				try
				{
					List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);
					return DescribeDataType(new GenerationOptions(), false, DatabaseServerVersion.SqlServer2008, warnings);
				}
				catch(FileLoadException)
				{
					return Properties.Strings.SysParameter_DataTypeDescription__Type_detail_unvailable_;
				}
			}
		}

		[XmlIgnore]
		public string DataTypeDescriptionForReturn
		{
			get
			{
				//In some render generation scenarios, alias (UDT) types are unretrievable due to
				//deserialization errors. To combat this, we need to render control back to the caller.
				try
				{
					List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);
					return DescribeDataType(new GenerationOptions(), true, DatabaseServerVersion.SqlServer2008, warnings);
				}
				catch(FileLoadException)
				{
					return Properties.Strings.SysParameter_DataTypeDescription__Type_detail_unvailable_;
				}	
			}
		}

		public string DescribeDataType(GenerationOptions options, bool forReturn, DatabaseServerVersion targetVersion, List<ScriptGenerationWarning> warnings)
		{
			if (warnings == null)
			{
				throw new ArgumentException("Warnings cannot be null", "warnings");
			}
			StringBuilder builder = new StringBuilder(128);
			SysEntry obj = Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID);
			if (obj is SysType)
			{
				SysType type = obj as SysType;
				if (options.ReplaceUserDefinedSqlTypesWithBaseTypes && type.IsUserDefined)
				{
					SysEntry baseObj = Container.GetClassedObject(DatabaseObjectClass.Type, type.SystemTypeID);
					if (baseObj is SysType)
					{
						type = baseObj as SysType;
					}
				}
				if (type.IsUserDefined)
				{
					builder.Append(type.ObjectSchemaName.DelimitSqlIdentifier());
					builder.Append(".");
				}
				builder.Append(type.Name);
				builder.Append(" ");
				switch (type.Name.ToLowerInvariant())
				{
					case "char":
					case "binary":
						builder.Append("(");
						builder.Append(_maxLength.ToString(System.Globalization.CultureInfo.InvariantCulture));
						builder.Append(") ");
						break;
					case "nchar":
						int charLen = _maxLength / 2;
						builder.Append("(");
						builder.Append(charLen.ToString(System.Globalization.CultureInfo.InvariantCulture));
                        builder.Append(") ");
						break;
					case "varchar":
					case "varbinary":
						if (_maxLength == -1)
						{
							//NOTE: This may need to be changed to use a dynamic max length based on the 
							//capabilities of the backend
							if (VersionHelper.IsEqualToOrHigherThan(targetVersion, DatabaseServerVersion.SqlServer2005))
							{
								builder.Append("(MAX) ");
							}
							else
							{
								warnings.Add(
									new ScriptGenerationWarning(
										ScriptGenerationWarningLevel.High,
										string.Format(System.Globalization.CultureInfo.CurrentCulture, Properties.Strings.SysParameter_MAX_data_types_only_supported_in_SQL_Server_2005_or_higher__8000_used_as_object_length_for_non_unicode_parameter__0__, ObjectDesriptiveName),
										this)
									);
								builder.Append("(8000) ");
							}
						}
						else
						{
							builder.Append("(");
							builder.Append(_maxLength.ToString(System.Globalization.CultureInfo.InvariantCulture));
							builder.Append(") ");
						}
						break;
					case "nvarchar":
						if (_maxLength == -1)
						{
							if (VersionHelper.IsEqualToOrHigherThan(targetVersion, DatabaseServerVersion.SqlServer2005))
							{
								builder.Append("(MAX) ");
							}
							else
							{
								warnings.Add(
									new ScriptGenerationWarning(
										ScriptGenerationWarningLevel.High,
										string.Format(System.Globalization.CultureInfo.CurrentCulture, Properties.Strings.SysParameter_MAX_data_types_only_supported_in_SQL_Server_2005_or_higher__4000_used_as_object_length_for_unicode_parameter__0__, ObjectDesriptiveName),
										this)
									);
								builder.Append("(4000) ");
							}
						}
						else
						{
							int len = _maxLength / 2;
							builder.Append("(");
							builder.Append(len.ToString(System.Globalization.CultureInfo.InvariantCulture));
							builder.Append(") ");
						}
						break;
					case "decimal":
					case "numeric":
						builder.Append("(");
						builder.Append(_precision.ToString(System.Globalization.CultureInfo.InvariantCulture));
						builder.Append(", ");
						builder.Append(_scale.ToString(System.Globalization.CultureInfo.InvariantCulture));
						builder.Append(") ");
						break;
					case "xml":
						if (VersionHelper.IsEqualToOrHigherThan(targetVersion, DatabaseServerVersion.SqlServer2005))
						{
							if (_xmlCollectionID > 0)
							{
								string xmlSchString = Container.GetClassedObjectName(DatabaseObjectClass.XmlSchemaCollection, _xmlCollectionID);
								if (!string.IsNullOrEmpty(xmlSchString))
								{
									builder.Append("(");
									builder.Append(xmlSchString);
									builder.Append(") ");
								}
							}
						}
						else
						{
							warnings.Add(
								new ScriptGenerationWarning(
									ScriptGenerationWarningLevel.High,
									string.Format(System.Globalization.CultureInfo.CurrentCulture, Properties.Strings.SysParameter_XML_data_types_only_supported_in_SQL_Server_2005_or_higher__varchar__8000__used_as_data_type_for_xml_parameter__0__, ObjectDesriptiveName),
									this)
								);
							builder.Length = 0;
							builder.Append("[varchar] (8000) ");
						}
						break;
				}
				if (type.IsTableType && VersionHelper.IsLowerThan(targetVersion, DatabaseServerVersion.SqlServer2008))
				{
					warnings.Add(
						new ScriptGenerationWarning(
							ScriptGenerationWarningLevel.High, 
							string.Format(System.Globalization.CultureInfo.CurrentCulture, Properties.Strings.SysParameter_Table_data_types_only_supported_in_SQL_Server_2008_or_higher__No_alternative_was_available_for_parameter__0__, ObjectDesriptiveName),
							this)
						);
				}
			}
			else if (obj is SysAssemblyType)
			{
				SysAssemblyType assemblyType = obj as SysAssemblyType;
				builder.Append(assemblyType.ObjectQualifiedName);
			}
			else
			{
				warnings.Add(
					new ScriptGenerationWarning(
						ScriptGenerationWarningLevel.Critical, 
						string.Format(System.Globalization.CultureInfo.CurrentCulture, Properties.Strings.SysParameter_Couldn_t_generate_type_specification_for_parameter__0__, ObjectDesriptiveName),
						this)
					);
				return string.Empty;
			}
			if (HasDefaultValue && !forReturn)
			{
				builder.Append(" = ");
				builder.Append(SqlObjectFormatter.GetFormattedSql(DefaultValue, "nvarchar", false));
				builder.Append(" ");
			}
			if (IsReadonly && !forReturn)
			{
				builder.Append("READONLY");
			}
			else if (IsOutput && !forReturn)
			{
				builder.Append("OUTPUT");
			}
			return builder.ToString();
		}
			
		[XmlIgnore]
		public string DataTypeName
		{
			get
			{
				return Container.GetClassedObjectName(DatabaseObjectClass.Type, _userTypeID);
			} 
		}
		
		internal override SysEntry GetObjectByEquivalentInternal(SchemaContainer container, ComparisonOptions options)
		{
			var parentEquivalent = this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, ObjectMajorId).GetObjectByEquivalent(container, options);
			if (parentEquivalent == null)
			{
				return null;
			}

			var parameters = container.GetParametersForObject(parentEquivalent);
			return parameters.FirstOrDefault(sp => string.Equals(sp.Name, Name,
				options.UseCaseSensitiveMatching
					? StringComparison.InvariantCulture
					: StringComparison.InvariantCultureIgnoreCase));
		}
	}
}
#pragma warning restore 162
