/*
 * Represents one routine parameter row read from the catalog and lets the schema engine load,
 * compare, link and locate it. FromDataReader loads a row into the private fields declared in the
 * properties part, either through the private reader constructor or on an existing instance; the
 * copy constructor clones those same fields. IsEqualTo, ReferencedObjectsInternal,
 * GetPresenceCheckSql and CompatibilityLevel all resolve the stored numeric IDs through the shared
 * Container, so Container must be set before any of them is used. A parameter cannot be scripted
 * on its own, so Script throws.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Data;
using System.Xml;
using System.Xml.Serialization;
using System.Collections;
using System.Linq;
using System.Text;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Helper;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Exceptions;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using GarbeNix.Common.Sql;
using SQL = GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	public partial class SysParameter
	{
		public SysParameter()
		{
		}

		/// <summary>
		/// Copies every field of sourceObject, including Container, so the clone resolves type and
		/// parent IDs against the same container; DefaultValue is an object, so both instances
		/// share one reference.
		/// </summary>
		public SysParameter(SysParameter sourceObject)
		{
			this.Container = sourceObject.Container;
			_name = sourceObject.Name;
			_objectID = sourceObject.ObjectID;
			_parameterID = sourceObject.ParameterID;
			_userTypeID = sourceObject.UserTypeID;
			_maxLength = sourceObject.MaxLength;
			_precision = sourceObject.Precision;
			_scale = sourceObject.Scale;
			_isOutput = sourceObject.IsOutput;
			_isCursorRef = sourceObject.IsCursorRef;
			_hasDefaultValue = sourceObject.HasDefaultValue;
			_defaultValue = sourceObject.DefaultValue;
			_isReadonly = sourceObject.IsReadonly;
			_isXmlDocument = sourceObject.IsXmlDocument;
			_xmlCollectionID = sourceObject.XmlCollectionID;
			ColumnEncryptionKeyDatabaseName = sourceObject.ColumnEncryptionKeyDatabaseName;
			ColumnEncryptionKeyId = sourceObject.ColumnEncryptionKeyId;
			EncryptionAlgorithmName = sourceObject.EncryptionAlgorithmName;
			EncryptionType = sourceObject.EncryptionType;
		}

		/// <summary>
		/// Builds an instance straight from the current reader row; Container is not set here and
		/// must be assigned before any ID lookup.
		/// </summary>
		private SysParameter(IDataReader dataReader)
		{
			FromDataReader(dataReader);
		}

		/// <summary>
		/// Reads the current row by column position 0 to 17, so the query feeding it must return
		/// the columns in exactly this order. For columns 0 to 13 a DB null leaves the field at its
		/// previous value (the type default on a fresh instance) rather than overwriting it.
		/// </summary>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0))
				_name = dataReader.GetString(0);

			if (!dataReader.IsDBNull(1))
				_objectID = dataReader.GetInt32(1);

			if (!dataReader.IsDBNull(2))
				_parameterID = dataReader.GetInt32(2);

			if (!dataReader.IsDBNull(3))
				_userTypeID = dataReader.GetInt32(3);

			if (!dataReader.IsDBNull(4))
				_maxLength = dataReader.GetInt16(4);

			if (!dataReader.IsDBNull(5))
				_precision = dataReader.GetByte(5);

			if (!dataReader.IsDBNull(6))
				_scale = dataReader.GetByte(6);

			if (!dataReader.IsDBNull(7))
				_isOutput = dataReader.GetBoolean(7);

			if (!dataReader.IsDBNull(8))
				_isCursorRef = dataReader.GetBoolean(8);

			if (!dataReader.IsDBNull(9))
				_hasDefaultValue = dataReader.GetBoolean(9);

			if (!dataReader.IsDBNull(10))
				_defaultValue = dataReader.GetValue(10);

			if (!dataReader.IsDBNull(11))
				_isReadonly = dataReader.GetBoolean(11);

			if (!dataReader.IsDBNull(12))
				_isXmlDocument = dataReader.GetBoolean(12);

			if (!dataReader.IsDBNull(13))
				_xmlCollectionID = dataReader.GetInt32(13);

            // The encryption columns go through the IfAvailable helpers instead of IsDBNull
            // checks, and their results are assigned unconditionally.
            ColumnEncryptionKeyDatabaseName = dataReader.GetStringIfAvailable(14);

            ColumnEncryptionKeyId = dataReader.GetInt32IfAvailable(15);

            EncryptionAlgorithmName = dataReader.GetStringIfAvailable(16);

            EncryptionType = (EncryptionType)dataReader.GetInt32IfAvailable(17);
			// Advances the reader; the result is true only when no further row follows, and false
			// when another row is waiting.
			return !dataReader.Read();
		}
	
		/// <summary>
		/// Compares only user type, max length, precision, scale, output flag and XML schema
		/// collection; the cursor, default value, readonly, XML document and encryption fields take
		/// no part. Every mismatch is collected rather than stopping at the first one.
		/// </summary>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			// A non-parameter entry counts as unequal and reports no difference fields.
			if (!(entry is SysParameter))
			{
				differenceFields = null;
				return false;
			}

			SysParameter dest = entry as SysParameter;
			// Created only on the first mismatch, so differenceFields stays null when everything
			// matches.
			List<SchemaDifferenceField> differences = null;

			bool areEqual = true;
			#region User Type
			// Types are compared by the name each container resolves for its own ID, so parameters
			// from two databases with different type IDs still match when the type names agree.
			string sourceTypeName = Container.GetClassedObjectName(DatabaseObjectClass.Type, _userTypeID);
			string targetTypeName = dest.Container.GetClassedObjectName(DatabaseObjectClass.Type, dest._userTypeID);

			if (!ComparisonHelper.CompareString(sourceTypeName, targetTypeName, options.UseCaseSensitiveMatching))
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("UserTypeID", "user_type_id", sourceTypeName, targetTypeName, FieldDifferenceType.MainEntry));
				areEqual = false;
			}
			#endregion
			#region Max Length
			// Example: a source max length of 20 and a target of 40, with IgnoreMaxLength off,
			// adds a MaxLength entry with the values "20" and "40" and makes the result false.
			if(!options.IgnoreMaxLength && _maxLength != dest._maxLength)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("MaxLength", "max_length", _maxLength.ToString(), dest._maxLength.ToString(), FieldDifferenceType.MainEntry));
				areEqual = false;
			}
			#endregion
			#region Precision
			// The single IgnorePrecisionAndScale flag suppresses both this check and the scale
			// check below.
			if(!options.IgnorePrecisionAndScale && _precision != dest._precision)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("Precision", "precision", _precision.ToString(), dest._precision.ToString(), FieldDifferenceType.MainEntry));
				areEqual = false;
			}
			#endregion
			#region Scale
			if(!options.IgnorePrecisionAndScale && _scale != dest._scale)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("Scale", "scale", _scale.ToString(), dest._scale.ToString(), FieldDifferenceType.MainEntry));
				areEqual = false;
			}
			#endregion
			#region Is_Output
			if(_isOutput != dest._isOutput)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("IsOutput", "is_output", _isOutput.ToString(), dest._isOutput.ToString(), FieldDifferenceType.MainEntry));
				areEqual = false;
			}
			#endregion
			#region XML Schema Collection ID
			if (!options.IgnoreXmlSchemaCollectionProperties)
			{
				// As with the type, collections are matched by resolved name rather than by ID.
				string srcXmlSch = Container.GetClassedObjectName(DatabaseObjectClass.XmlSchemaCollection, _xmlCollectionID);
				string destXmlSch = dest.Container.GetClassedObjectName(DatabaseObjectClass.XmlSchemaCollection, dest._xmlCollectionID);
				if (!ComparisonHelper.CompareString(srcXmlSch, destXmlSch, options.UseCaseSensitiveMatching))
				{
					if (differences == null)
					{
						differences = new List<SchemaDifferenceField>();
					}
					differences.Add(new SchemaDifferenceField("XmlCollectionID", "xml_collection_id", srcXmlSch, destXmlSch, FieldDifferenceType.MainEntry));
					areEqual = false;
				}
			}
			#endregion

			differenceFields = differences;
			return areEqual;
		}

		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{ 
			get
			{ 
				//Parent Object
				List<SysEntry> objects = new List<SysEntry>();
				// Collects the parent object, user type, XML schema collection and column
				// encryption key in that order; any lookup that yields null is left out, so the
				// list holds between zero and four entries.
				SysEntry obj = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);
				if (obj != null)
					objects.Add(obj);
				//User Type
				SysEntry type = Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID);
				if (type != null)
					objects.Add(type);
				//Xml Sch Collection
				SysEntry collection = Container.GetClassedObject(DatabaseObjectClass.XmlSchemaCollection, _xmlCollectionID);
				if (collection != null)
					objects.Add(collection);

		        var cek = Container.GetClassedObject(DatabaseObjectClass.ColumnEncryptionKey, ColumnEncryptionKeyId);
                if (cek != null)
                {
                    objects.Add(cek);
                }    

				return objects; 
			}
		}

		/// <summary>
		/// The parent is looked up from the same ObjectID that is reported as ObjectMajorId and
		/// ParentObjectMajorId.
		/// </summary>
		[XmlIgnore]
		internal override SysEntry ParentObjectInternal { get { return Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID); } }

		[XmlIgnore]
		public override int ObjectMajorId{ get { return _objectID; } }

		/// <summary>
		/// ParameterID is reported as the minor ID, paired with the parent's ID as the major ID.
		/// </summary>
		[XmlIgnore]
		public override int ObjectMinorId{ get { return _parameterID; } }

		[XmlIgnore]
		public override string ObjectName	{ get { return _name; } }

		[XmlIgnore]
		public override int ParentObjectMajorId{ get { return _objectID; } }

        /// <summary>
        /// No schema or principal is tracked for a parameter, so both IDs are reported as zero.
        /// </summary>
        [XmlIgnore]
        public override int ObjectSchemaId { get { return 0; } }

        [XmlIgnore]
        public override int ObjectPrincipalId { get { return 0; } }

		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass { get{ return DatabaseObjectClass.Parameter;} }

		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass{get{ return DatabaseObjectSubClass.Parameter; }}

		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel { get { return DatabaseServerVersion.SqlServer2000; } }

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
		public override string RepresentativeNoun { get { return "Parameter"; } }

		[XmlIgnore]
		public override string RepresentativePlural { get { return "Parameters"; } }

		[XmlIgnore]
		public override Image Icon { get { return Properties.Resources.SysParameter; } }

		[XmlIgnore]
		public override bool IsComparable{get { return true; }}

		[XmlIgnore]
		public override bool HasOwner { get { return false; } }

		[XmlIgnore]
		public override bool IsSchemaScoped{ get { return false; } }

		/// <summary>
		/// A direct scripting request throws NotSupportedException, since the type only supports
		/// scripting through its routine.
		/// </summary>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			throw new NotSupportedException(Properties.Strings.SysParameter_Cannot_script_a_parameter_object_directly_);
		}

		/// <summary>
		/// Builds a query that returns rows only when a parameter with this name exists on the
		/// parent routine. The name and the qualified parent name are passed through
		/// EscapeSqlQuotes before they are placed in single-quoted literals.
		/// </summary>
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder builder = new StringBuilder(128);
			// SQL Server 2000 has no sys.parameters view, so this branch checks syscolumns keyed
			// by [id]; later versions query sys.parameters keyed by [object_id].
			if(serverVersion == DatabaseServerVersion.SqlServer2000)
			{
				builder.Append("SELECT * FROM [syscolumns] ");
				builder.Append("WHERE ");
				builder.Append("[name] = '");
				builder.Append(_name.EscapeSqlQuotes());
				builder.Append("'");
				builder.Append(" AND ");
				builder.Append("[id] = OBJECT_ID('");
				builder.Append(Container.GetQualifiedObjectName(_objectID).EscapeSqlQuotes());
				builder.Append("')");
			}
			else
			{
				builder.Append("SELECT * FROM [sys].[parameters] ");
				builder.Append("WHERE ");
				builder.Append("[name] = '");
				builder.Append(_name.EscapeSqlQuotes());
				builder.Append("'");
				builder.Append(" AND ");
				builder.Append("[object_id] = OBJECT_ID('");
				builder.Append(Container.GetQualifiedObjectName(_objectID).EscapeSqlQuotes());
				builder.Append("')");
			}
			return builder.ToString(); 
		}

		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				// Starts from the version the user type needs and only raises it. Example: a
				// varchar parameter whose type maps to SQL Server 2000 but has max length -1 is
				// raised to SQL Server 2005, and so is any parameter bound to a nonzero XML schema
				// collection.
				DatabaseServerVersion retVal = ComparisonHelper.GetVersionForType(_userTypeID, this.Container);
				if (_xmlCollectionID != 0 && VersionHelper.IsLowerThan(retVal, DatabaseServerVersion.SqlServer2005))
				{
					retVal = DatabaseServerVersion.SqlServer2005;
				}

				if (_maxLength == -1 && VersionHelper.IsLowerThan(retVal, DatabaseServerVersion.SqlServer2005))
				{
					retVal = DatabaseServerVersion.SqlServer2005;
				}

				return retVal;
			}
		}
	}
}
