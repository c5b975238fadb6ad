/*
 * Holds the per-parameter catalog values as plain fields with pass-through properties.
 * FromDataReader and the copy constructor write the fields directly, while the comparison,
 * scripting and lookup code reads them. The four encryption values are auto-properties with no
 * backing field.
 */
#pragma warning disable 109
#pragma warning restore 109
using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Xml.Schema;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Comparison;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	public partial class SysParameter
	{
		#region Properties

		#region Name
		/// <summary>
		/// Starts as an empty string rather than null; ObjectDesriptiveName treats an empty name as
		/// the routine's return value instead of a named parameter.
		/// </summary>
		private string _name = String.Empty;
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
		#endregion

		#region Object ID
		/// <summary>
		/// ID of the owning routine; it doubles as ObjectMajorId and ParentObjectMajorId and is the
		/// key used to find the parent in the Container.
		/// </summary>
		private int _objectID;
		public int ObjectID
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
		#endregion

		#region Parameter ID
		/// <summary>
		/// Reported as the minor ID and used as the sort key in CompareTo.
		/// </summary>
		private int _parameterID;
		public int ParameterID
		{
			get
			{
				return _parameterID;
			}
			set
			{
				_parameterID = value;
			}
		}
		#endregion

		#region User Type ID
		private int _userTypeID;
		public int UserTypeID
		{
			get
			{
				return _userTypeID;
			}
			set
			{
				_userTypeID = value;
			}
		}
		#endregion

		#region Max Length
		/// <summary>
		/// Stored in bytes, with -1 marking a MAX length. DescribeDataType halves the value for
		/// nchar and nvarchar, so 40 is scripted as nvarchar (20).
		/// </summary>
		private Int16 _maxLength;
		public Int16 MaxLength
		{
			get
			{
				return _maxLength;
			}
			set
			{
				_maxLength = value;
			}
		}
		#endregion

		#region Precision
		/// <summary>
		/// Scripted only for decimal and numeric types, together with scale.
		/// </summary>
		private byte _precision;
		public byte Precision
		{
			get
			{
				return _precision;
			}
			set
			{
				_precision = value;
			}
		}
		#endregion

		#region Scale
		private byte _scale;
		public byte Scale
		{
			get
			{
				return _scale;
			}
			set
			{
				_scale = value;
			}
		}
		#endregion

		#region Is_Output
		private bool _isOutput;
		public bool IsOutput
		{
			get
			{
				return _isOutput;
			}
			set
			{
				_isOutput = value;
			}
		}
		#endregion

		#region Is_Cursor_Ref
		private bool _isCursorRef;
		public bool IsCursorRef
		{
			get
			{
				return _isCursorRef;
			}
			set
			{
				_isCursorRef = value;
			}
		}
		#endregion

		#region Has_Default_Value
		private bool _hasDefaultValue;
		public bool HasDefaultValue
		{
			get
			{
				return _hasDefaultValue;
			}
			set
			{
				_hasDefaultValue = value;
			}
		}
		#endregion

		#region Default_Value
		private object _defaultValue;
		public object DefaultValue
		{
			get
			{
				return _defaultValue;
			}
			set
			{
				_defaultValue = value;
			}
		}
		#endregion

		#region IsReadonly
		private bool _isReadonly;
		public bool IsReadonly
		{
			get
			{
				return _isReadonly;
			}
			set
			{
				_isReadonly = value;
			}
		}
		#endregion

		#region IsXmlDocument
		private bool _isXmlDocument;
		public bool IsXmlDocument
		{
			get
			{
				return _isXmlDocument;
			}
			set
			{
				_isXmlDocument = value;
			}
		}
		#endregion

		#region XmlCollectionID
		/// <summary>
		/// Zero means no XML schema collection; a nonzero value raises CompatibilityLevel to at
		/// least SQL Server 2005.
		/// </summary>
		private int _xmlCollectionID;
		public int XmlCollectionID
		{
			get
			{
				return _xmlCollectionID;
			}
			set
			{
				_xmlCollectionID = value;
			}
		}

        public string ColumnEncryptionKeyDatabaseName { get; set; }
        public int ColumnEncryptionKeyId { get; set; }
        public string EncryptionAlgorithmName { get; set; }
        public EncryptionType EncryptionType { get; set; }
        #endregion
        #endregion
    }
}
