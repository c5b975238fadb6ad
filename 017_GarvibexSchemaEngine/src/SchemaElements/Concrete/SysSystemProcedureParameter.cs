using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Interfaces;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	[System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]	
	public sealed class SysSystemProcedureParameter : SysEntry, IAttachableScopeEntry
	{
		#region \ Members \
		private string _name = string.Empty;
		private int _objectID;
		private int _parameterID;
		private int _userTypeID;
		private short _maxLength;
		private byte _precision;
		private byte _scale;
		private bool _isOutput;
		private bool _isCursorRef;
		private bool _hasDefaultValue;
		private object _defaultValue;
		private bool _isReadonly;
		private bool _isXmlDocument;
		private int _xmlCollectionID;
		#endregion
		
		#region \ Properties \
		
		[XmlIgnore()]
		internal SysParameter ParameterObject
		{
			get
			{
				SysParameter parameter = new SysParameter();
				
				parameter.Name = _name;
				parameter.ObjectID = _objectID;
				parameter.ParameterID = _parameterID;
				parameter.UserTypeID = _userTypeID;
				parameter.MaxLength = _maxLength;
				parameter.Precision = _precision;
				parameter.Scale = _scale;
				parameter.IsOutput = _isOutput;
				parameter.IsCursorRef = _isCursorRef;
				parameter.HasDefaultValue = _hasDefaultValue;
				parameter.DefaultValue = _defaultValue;
				parameter.IsReadonly = _isReadonly;
				parameter.IsXmlDocument = _isXmlDocument;
				parameter.XmlCollectionID = _xmlCollectionID;

				return parameter;
			}
		}

		
		public string Name 
		{
			get { return _name; }
			set { _name = value; }
		}

		public int ObjectID 
		{
			get { return _objectID; }
			set { _objectID = value; }
		}

		public int ParameterID 
		{
			get { return _parameterID; }
			set { _parameterID = value; }
		}

		public int UserTypeID 
		{
			get { return _userTypeID; }
			set { _userTypeID = value; }
		}

		public short MaxLength 
		{
			get { return _maxLength; }
			set { _maxLength = value; }
		}

		public byte Precision 
		{
			get { return _precision; }
			set { _precision = value; }
		}

		public byte Scale 
		{
			get { return _scale; }
			set { _scale = value; }
		}

		public bool IsOutput 
		{
			get { return _isOutput; }
			set { _isOutput = value; }
		}

		public bool IsCursorRef 
		{
			get { return _isCursorRef; }
			set { _isCursorRef = value; }
		}

		public bool HasDefaultValue 
		{
			get { return _hasDefaultValue; }
			set { _hasDefaultValue = value; }
		}

		public object DefaultValue 
		{
			get { return _defaultValue; }
			set { _defaultValue = value; }
		}

		public bool IsReadonly 
		{
			get { return _isReadonly; }
			set { _isReadonly = value; }
		}

		public bool IsXmlDocument 
		{
			get { return _isXmlDocument; }
			set { _isXmlDocument = value; }
		}

		public int XmlCollectionID 
		{
			get { return _xmlCollectionID; }
			set { _xmlCollectionID = value; }
		}

		#endregion
		
		#region \ Constructors \
		
		/// <summary>
		/// Default constructor for a systemprocedureparameter
		/// </summary>
		public SysSystemProcedureParameter()
		{
		}

		/// <summary>
		/// Copy constructor for a systemprocedureparameter
		/// </summary>
		public SysSystemProcedureParameter(SysSystemProcedureParameter SourceObject)
		{
			// Container information.
			this.Container = SourceObject.Container;

			_name = SourceObject.Name;
			_objectID = SourceObject.ObjectID;
			_parameterID = SourceObject.ParameterID;
			_userTypeID = SourceObject.UserTypeID;
			_maxLength = SourceObject.MaxLength;
			_precision = SourceObject.Precision;
			_scale = SourceObject.Scale;
			_isOutput = SourceObject.IsOutput;
			_isCursorRef = SourceObject.IsCursorRef;
			_hasDefaultValue = SourceObject.HasDefaultValue;
			_defaultValue = SourceObject.DefaultValue;
			_isReadonly = SourceObject.IsReadonly;
			_isXmlDocument = SourceObject.IsXmlDocument;
			_xmlCollectionID = SourceObject.XmlCollectionID;
		}

		/// <summary>
		/// Creates a new systemprocedureparameter from a IDataReader Instance
		/// </summary>
		private SysSystemProcedureParameter(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}
		#endregion
		
		#region \ Methods \		 

		/// <summary>
		/// Reads the values from a record in an IDataReader into the entity
		/// </summary>
		public override bool FromDataReader(IDataReader dataReader)
		{
			// Name
			if (!(dataReader.IsDBNull(0))) _name = dataReader.GetString(0);

			// ObjectID
			if (!(dataReader.IsDBNull(1))) _objectID = dataReader.GetInt32(1);

			// ParameterID
			if (!(dataReader.IsDBNull(2))) _parameterID = dataReader.GetInt32(2);

			// UserTypeID
			if (!(dataReader.IsDBNull(3))) _userTypeID = dataReader.GetInt32(3);

			// MaxLength
			if (!(dataReader.IsDBNull(4))) _maxLength = dataReader.GetInt16(4);

			// Precision
			if (!(dataReader.IsDBNull(5))) _precision = dataReader.GetByte(5);

			// Scale
			if (!(dataReader.IsDBNull(6))) _scale = dataReader.GetByte(6);

			// IsOutput
			if (!(dataReader.IsDBNull(7))) _isOutput = dataReader.GetBoolean(7);

			// IsCursorRef
			if (!(dataReader.IsDBNull(8))) _isCursorRef = dataReader.GetBoolean(8);

			// HasDefaultValue
			if (!(dataReader.IsDBNull(9))) _hasDefaultValue = dataReader.GetBoolean(9);

			// DefaultValue
			if (!(dataReader.IsDBNull(10))) _defaultValue = dataReader.GetValue(10);

			// IsReadonly
			if (!(dataReader.IsDBNull(11))) _isReadonly = dataReader.GetBoolean(11);

			// IsXmlDocument
			if (!(dataReader.IsDBNull(12))) _isXmlDocument = dataReader.GetBoolean(12);

			// XmlCollectionID
			if (!(dataReader.IsDBNull(13))) _xmlCollectionID = dataReader.GetInt32(13);
			return !dataReader.Read();
		}

		/// <summary>
		/// Checks for equality between two SqlSystemProcedureParameter objects.
		/// </summary>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysSystemProcedureParameter))
			{
				// Not an object of the right type.

				differenceFields = null;
				return false;
			}

			SysSystemProcedureParameter comparisonEntry = entry as SysSystemProcedureParameter;

			List<SchemaDifferenceField> differences = null;			
			bool isEqual = true;					
					
			// Not Null, and value 	not Equal
			if (_userTypeID != comparisonEntry._userTypeID)
			{	
				// Values not equal		 
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				
				differences.Add(new SchemaDifferenceField("UserTypeID", "user_type_id", _userTypeID.ToString(), comparisonEntry._userTypeID.ToString(), FieldDifferenceType.MainEntry));

				isEqual = false;
			}
			
			if (!options.IgnoreMaxLength)
			{
				// Not Null, and value 	not Equal
				if (_maxLength != comparisonEntry._maxLength)
				{	
					// Values not equal		 
					if (differences == null)
					{
						differences = new List<SchemaDifferenceField>();
					}
					
					differences.Add(new SchemaDifferenceField("MaxLength", "max_length", _maxLength.ToString(), comparisonEntry._maxLength.ToString(), FieldDifferenceType.MainEntry));

					isEqual = false;
				}					
			}
			
			if (!options.IgnorePrecisionAndScale)
			{
				// Not Null, and value 	not Equal
				if (_precision != comparisonEntry._precision)
				{	
					// Values not equal		 
					if (differences == null)
					{
						differences = new List<SchemaDifferenceField>();
					}
					
					differences.Add(new SchemaDifferenceField("Precision", "precision", _precision.ToString(), comparisonEntry._precision.ToString(), FieldDifferenceType.MainEntry));

					isEqual = false;
				}					
			}
			
			if (!options.IgnorePrecisionAndScale)
			{
				// Not Null, and value 	not Equal
				if (_scale != comparisonEntry._scale)
				{	
					// Values not equal		 
					if (differences == null)
					{
						differences = new List<SchemaDifferenceField>();
					}
					
					differences.Add(new SchemaDifferenceField("Scale", "scale", _scale.ToString(), comparisonEntry._scale.ToString(), FieldDifferenceType.MainEntry));

					isEqual = false;
				}					
			}
			
			// Not Null, and value 	not Equal
			if (_isOutput != comparisonEntry._isOutput)
			{	
				// Values not equal		 
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				
				differences.Add(new SchemaDifferenceField("IsOutput", "is_output", _isOutput.ToString(), comparisonEntry._isOutput.ToString(), FieldDifferenceType.MainEntry));

				isEqual = false;
			}					
			
			if (!options.IgnoreXmlSchemaCollectionProperties)
			{
				// Not Null, and value 	not Equal
				if (_xmlCollectionID != comparisonEntry._xmlCollectionID)
				{	
					// Values not equal		 
					if (differences == null)
					{
						differences = new List<SchemaDifferenceField>();
					}
					
					differences.Add(new SchemaDifferenceField("XmlCollectionID", "xml_collection_id", _xmlCollectionID.ToString(), comparisonEntry._xmlCollectionID.ToString(), FieldDifferenceType.MainEntry));

					isEqual = false;
				}					
			}
			
			// Done.
			differenceFields = differences;
			return isEqual;
		}

        #endregion

		#region \ Dependency Checking \
		[XmlIgnore()] // Ignore
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{			
				List<SysEntry> objects = new List<SysEntry>();
										
				return objects;
			}
		}
		#endregion
		
		#region \ Static Properties
		[XmlIgnore()] // Ignore
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return null;
			}
		}
					
		[XmlIgnore()]			
		public override int ObjectMajorId
		{
			get
			{				
				return _objectID;
			}
		}
						
		[XmlIgnore()]			
		public override int ObjectMinorId
		{
			get
			{				
				return _parameterID;
			}
		}
						
		[XmlIgnore()]			
		public override string ObjectName
		{
			get
			{				
				return Name;
			}
		}
			
		[XmlIgnore()]			
		public override int ParentObjectMajorId
		{
			get
			{				
				return _objectID;
			}
		}
						
		[XmlIgnore()]			
		public override int ObjectSchemaId
		{
			get
			{				
				return 0;
			}
		}
					
		[XmlIgnore()]			
		public override int ObjectPrincipalId
		{
			get
			{				
				return 0;
			}
		}
					
		[XmlIgnore()]			
		public override DatabaseObjectClass ObjectClass
		{
			get
			{				
				return DatabaseObjectClass.None;
			}
		}
			
		[XmlIgnore()]			
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{				
				return DatabaseObjectSubClass.SystemProcedureParameter;
			}
		}
				
		[XmlIgnore()]			
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get
			{				
				return DatabaseServerVersion.SqlServer2000;
			}
		}
		
		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}
							
		[XmlIgnore()]			
		public override bool RequiresDependencyChecking
		{
			get
			{				
				return false;
			}
		}
					
		[XmlIgnore()]			
		public override string RepresentativeNoun
		{
			get
			{				
				return "System Procedure Parameter";
			}
		}
					
		[XmlIgnore()]			
		public override string RepresentativePlural
		{
			get
			{				
				return "System Procedure Parameters";
			}
		}
					
		[XmlIgnore()]			
		public override System.Drawing.Image Icon
		{
			get
			{				
				return Garvibex.SchemaEngine.Properties.Resources.SysSystemProcedureParameter;
			}
		}
					
		[XmlIgnore()]			
		public override bool IsComparable
		{
			get
			{				
				return true;
			}
		}
					
		[XmlIgnore()]			
		public override bool HasOwner
		{
			get
			{				
				return false;
			}
		}
					
		[XmlIgnore()]			
		public override bool IsSchemaScoped
		{
			get
			{				
				return false;
			}
		}

		[XmlIgnore()]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2000;
			}
		}
								
				
		#endregion
		
		#region \ Scripting \
		
		/// <summary>
		/// Generates a SQL script that corresponds to the current values stored in the SQLSystemProcedureParameter object.
		/// </summary>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
			{
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
			}
			
			StringBuilder builder = new StringBuilder(256);
			List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);
			
			switch(generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					{
						// Drop
						break;
					}
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					{
						// Create
						break;
					}
			}
			return new ScriptStorage(new string[]{builder.ToString()}, warnings, this, serverVersion, generationType);
		}

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			return string.Empty;
		}
		#endregion
	}
}
