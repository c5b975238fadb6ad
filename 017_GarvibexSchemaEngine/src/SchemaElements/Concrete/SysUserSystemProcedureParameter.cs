using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Text;
using System.Xml.Serialization;
using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	[GeneratedCode("SchemaEngineCodeGenerator","1")]
	public sealed class SysUserSystemProcedureParameter : SysEntry, IAttachableScopeEntry
	{

		#region SchemaEngine Generated Code

		#region Constructors

		/// <summary>
		/// Creates a new instance of a System User System Procedure Parameter.
		/// </summary>
		public SysUserSystemProcedureParameter()
		{
		}

		/// <summary>
		/// Copies the state of another SysUserSystemProcedureParameter object into a new SysUserSystemProcedureParameter
		/// </summary>
		public SysUserSystemProcedureParameter(SysUserSystemProcedureParameter SourceObject)
		{
			this.Container = SourceObject.Container;
			_Name = SourceObject.Name;
			_ObjectID = SourceObject.ObjectID;
			_ParameterID = SourceObject.ParameterID;
			_UserTypeID = SourceObject.UserTypeID;
			_MaxLength = SourceObject.MaxLength;
			_Precision = SourceObject.Precision;
			_Scale = SourceObject.Scale;
			_IsOutput = SourceObject.IsOutput;
			_IsCursorRef = SourceObject.IsCursorRef;
			_HasDefaultValue = SourceObject.HasDefaultValue;
			_DefaultValue = SourceObject.DefaultValue;
			_IsReadonly = SourceObject.IsReadonly;
			_IsXmlDocument = SourceObject.IsXmlDocument;
			_XmlCollectionID = SourceObject.XmlCollectionID;	
		}

		/// <summary>
		/// Creates a new instance of the <see cref="SysUserSystemProcedureParameter"/> object based on the properties of an <see cref="IDataReader"/>
		/// </summary>
		private SysUserSystemProcedureParameter(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}
		#endregion

		#region Properties

		/// <summary>
		/// Gets a <see cref="SysParameter"/> carrying the values of this parameter.
		/// </summary>
		[XmlIgnore]
		internal SysParameter ParameterObject
		{
			get
			{
				return new SysParameter
				{
					Name = _Name,
					ObjectID = _ObjectID,
					ParameterID = _ParameterID,
					UserTypeID = _UserTypeID,
					MaxLength = _MaxLength,
					Precision = _Precision,
					Scale = _Scale,
					IsOutput = _IsOutput,
					IsCursorRef = _IsCursorRef,
					HasDefaultValue = _HasDefaultValue,
					DefaultValue = _DefaultValue,
					IsReadonly = _IsReadonly,
					IsXmlDocument = _IsXmlDocument,
					XmlCollectionID = _XmlCollectionID
				};
			}
		}

		private string _Name = String.Empty;

		/// <summary>
		/// The value of the <c>name</c> database column
		/// </summary>
		public string Name
		{
			get { return _Name; }
			set
			{
				_Name = value;
			}
		}

		private int _ObjectID;

		/// <summary>
		/// The value of the <c>object_id</c> database column
		/// </summary>
		public int ObjectID
		{
			get { return _ObjectID; }
			set
			{
				_ObjectID = value;
			}
		}

		private int _ParameterID;

		/// <summary>
		/// The value of the <c>parameter_id</c> database column
		/// </summary>
		public int ParameterID
		{
			get { return _ParameterID; }
			set
			{
				_ParameterID = value;
			}
		}

		private int _UserTypeID;

		/// <summary>
		/// The value of the <c>user_type_id</c> database column
		/// </summary>
		public int UserTypeID
		{
			get { return _UserTypeID; }
			set
			{
				_UserTypeID = value;
			}
		}

		private Int16 _MaxLength;

		/// <summary>
		/// The value of the <c>max_length</c> database column
		/// </summary>
		public Int16 MaxLength
		{
			get { return _MaxLength; }
			set
			{
				_MaxLength = value;
			}
		}

		private Byte _Precision;

		/// <summary>
		/// The value of the <c>precision</c> database column
		/// </summary>
		public Byte Precision
		{
			get { return _Precision; }
			set
			{
				_Precision = value;
			}
		}

		private Byte _Scale;

		/// <summary>
		/// The value of the <c>scale</c> database column
		/// </summary>
		public Byte Scale
		{
			get { return _Scale; }
			set
			{
				_Scale = value;
			}
		}

		private bool _IsOutput;

		/// <summary>
		/// The value of the <c>is_output</c> database column
		/// </summary>
		public bool IsOutput
		{
			get { return _IsOutput; }
			set
			{
				_IsOutput = value;
			}
		}

		private bool _IsCursorRef;

		/// <summary>
		/// The value of the <c>is_cursor_ref</c> database column
		/// </summary>
		public bool IsCursorRef
		{
			get { return _IsCursorRef; }
			set
			{
				_IsCursorRef = value;
			}
		}

		private bool _HasDefaultValue;

		/// <summary>
		/// The value of the <c>has_default_value</c> database column
		/// </summary>
		public bool HasDefaultValue
		{
			get { return _HasDefaultValue; }
			set
			{
				_HasDefaultValue = value;
			}
		}

		private Object _DefaultValue;

		/// <summary>
		/// The value of the <c>default_value</c> database column
		/// </summary>
		public Object DefaultValue
		{
			get { return _DefaultValue; }
			set
			{
				_DefaultValue = value;
			}
		}

		private bool _IsReadonly;

		/// <summary>
		/// The value of the <c>is_readonly</c> database column
		/// </summary>
		public bool IsReadonly
		{
			get { return _IsReadonly; }
			set
			{
				_IsReadonly = value;
			}
		}

		private bool _IsXmlDocument;

		/// <summary>
		/// The value of the <c>is_xml_document</c> database column
		/// </summary>
		public bool IsXmlDocument
		{
			get { return _IsXmlDocument; }
			set
			{
				_IsXmlDocument = value;
			}
		}

		private int _XmlCollectionID;

		/// <summary>
		/// The value of the <c>xml_collection_id</c> database column
		/// </summary>
		public int XmlCollectionID
		{
			get { return _XmlCollectionID; }
			set
			{
				_XmlCollectionID = value;
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Sets the state of the object based on an <see cref="IDataReader"/>
		/// </summary>
		/// <returns>True if successful</returns>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0)) { _Name = dataReader.GetString(0); }
			if (!dataReader.IsDBNull(1)) { _ObjectID = dataReader.GetInt32(1); }
			if (!dataReader.IsDBNull(2)) { _ParameterID = dataReader.GetInt32(2); }
			if (!dataReader.IsDBNull(3)) { _UserTypeID = dataReader.GetInt32(3); }
			if (!dataReader.IsDBNull(4)) { _MaxLength = dataReader.GetInt16(4); }
			if (!dataReader.IsDBNull(5)) { _Precision = dataReader.GetByte(5); }
			if (!dataReader.IsDBNull(6)) { _Scale = dataReader.GetByte(6); }
			if (!dataReader.IsDBNull(7)) { _IsOutput = dataReader.GetBoolean(7); }
			if (!dataReader.IsDBNull(8)) { _IsCursorRef = dataReader.GetBoolean(8); }
			if (!dataReader.IsDBNull(9)) { _HasDefaultValue = dataReader.GetBoolean(9); }
			if (!dataReader.IsDBNull(10)) { _DefaultValue = dataReader.GetValue(10); }
			if (!dataReader.IsDBNull(11)) { _IsReadonly = dataReader.GetBoolean(11); }
			if (!dataReader.IsDBNull(12)) { _IsXmlDocument = dataReader.GetBoolean(12); }
			if (!dataReader.IsDBNull(13)) { _XmlCollectionID = dataReader.GetInt32(13); }

			return (!dataReader.Read());
		}

		/// <summary>
		/// Determines if a System User System Procedure Parameter object is functionally equal to another.
		/// </summary>
		/// <param name="entry">The <see cref="SysEntry"/> object being compared to.</param>
		/// <param name="differenceFields">A list of <see cref="SchemaDifferenceField"/> objects representing the differences between the two objects.</param>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysUserSystemProcedureParameter))
			{
				differenceFields = null;
				return false;
			}
			SysUserSystemProcedureParameter comparedEntry = (entry as SysUserSystemProcedureParameter);

			List<SchemaDifferenceField> differences = null;
			bool isEqualentry = true;

			if (this._UserTypeID != comparedEntry._UserTypeID)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("UserTypeID", "user_type_id", this._UserTypeID.ToString(), comparedEntry._UserTypeID.ToString(), FieldDifferenceType.MainEntry));
				isEqualentry = false;
			}

			if (!options.IgnoreMaxLength && this._MaxLength != comparedEntry._MaxLength)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("MaxLength", "max_length", this._MaxLength.ToString(), comparedEntry._MaxLength.ToString(), FieldDifferenceType.MainEntry));
				isEqualentry = false;
			}

			if (!options.IgnorePrecisionAndScale && this._Precision != comparedEntry._Precision)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("Precision", "precision", this._Precision.ToString(), comparedEntry._Precision.ToString(), FieldDifferenceType.MainEntry));
				isEqualentry = false;
			}

			if (!options.IgnorePrecisionAndScale && this._Scale != comparedEntry._Scale)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("Scale", "scale", this._Scale.ToString(), comparedEntry._Scale.ToString(), FieldDifferenceType.MainEntry));
				isEqualentry = false;
			}

			if (this._IsOutput != comparedEntry._IsOutput)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("IsOutput", "is_output", this._IsOutput.ToString(), comparedEntry._IsOutput.ToString(), FieldDifferenceType.MainEntry));
				isEqualentry = false;
			}

			if (!options.IgnoreXmlSchemaCollectionProperties && this._XmlCollectionID != comparedEntry._XmlCollectionID)
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("XmlCollectionID", "xml_collection_id", this._XmlCollectionID.ToString(), comparedEntry._XmlCollectionID.ToString(), FieldDifferenceType.MainEntry));
				isEqualentry = false;
			}

			differenceFields = differences;
			return isEqualentry;
		}
		#endregion

		#region Overrides

		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				// Don't really want to return parent object here, because it'll get encapsulated into other parent-child lists.
				return new List<SysEntry>();
			}
		}

		/// <summary>
		/// The parent object of this object
		/// </summary>
		[XmlIgnore]
		internal override SysEntry ParentObjectInternal { get { return null; } }

		/// <summary>
		/// The object ID pointing to the System User System Procedure Parameter
		/// </summary>
		[XmlIgnore]
		public override int ObjectMajorId { get { return _ObjectID; } }

		/// <summary>
		/// The object ID pointing to a related object
		/// </summary>
		[XmlIgnore]
		public override int ObjectMinorId { get { return _ParameterID; } }

		/// <summary>
		/// The name of the object
		/// </summary>
		[XmlIgnore]
		public override string ObjectName { get { return _Name; } }

		/// <summary>
		/// The object ID of the parent object
		/// </summary>
		[XmlIgnore]
		public override int ParentObjectMajorId
		{
			get { return _ObjectID; }
		}

		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get { return 0; }
		}

		[XmlIgnore]
		public override int ObjectPrincipalId { get { return 0; } }

		/// <summary>
		/// Gets the class of this object.
		/// </summary>
		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get { return DatabaseObjectClass.None; }
		}

		/// <summary>
		/// Gets the sub-class of this object.
		/// </summary>
		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get { return DatabaseObjectSubClass.UserSystemProcedureParameter; }
		}

		/// <summary>
		/// Gets a value that indicates the lowest version of Microsoft SQL Server supported by this object.
		/// </summary>
		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2000; }
		}

		/// <summary>
		/// Determines if this object is transactable
		/// </summary>
		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}

		/// <summary>
		/// Gets a value indicating whether or not the object is safe to drop without first checking for dependencies.
		/// </summary>
		[XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get { return false; }
		}

		/// <summary>
		/// Gets the noun representing the object.
		/// </summary>
		[XmlIgnore]
		public override string RepresentativeNoun
		{
			get { return "User System Procedure Parameter"; }
		}

		/// <summary>
		/// Gets the plural form of the representative noun of the object.
		/// </summary>
		[XmlIgnore]
		public override string RepresentativePlural
		{
			get { return "User System Procedure Parameters"; }
		}

		/// <summary>
		/// Gets an icon to represent the object.
		/// </summary>
		[XmlIgnore]
		public override Image Icon
		{
			get { return Resources.SysUserSystemProcedureParameter; }
		}

		/// <summary>
		/// Indicates if this object can be compared between two databases.
		/// </summary>
		[XmlIgnore]
		public override bool IsComparable
		{
			get { return true; }
		}

		[XmlIgnore]
		public override bool HasOwner
		{
			get { return false; }
		}

		/// <summary>
		/// Gets a value that indicates if this object is schema scoped or not.
		/// </summary>
		[XmlIgnore]
		public override bool IsSchemaScoped
		{
			get { return false; }
		}

		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
			{
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
			}

			StringBuilder sbScript = new StringBuilder(256);
			List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);

			switch (generationType)
			{
				case ScriptGenerationType.Alter:
				case ScriptGenerationType.Create:
					break;
				case ScriptGenerationType.Drop:
					break;
				case ScriptGenerationType.CreatePostRestore:
					break;
			}

			return new ScriptStorage(new string[] { sbScript.ToString() }, warnings, this, serverVersion, generationType);
		}

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			return string.Empty;
		}

		/// <summary>
		/// Gets the lowest database server version supported by this object.
		/// </summary>
		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2000; }
		}

		#endregion

		#endregion
	}
}
