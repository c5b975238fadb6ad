/*
 * Keeps a detached description of an external metadata column in plain read-write properties:
 * name, pipeline DataType, length, precision, scale and code page, plus read-only, key and
 * identity flags.
 */
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory
{
public class ExternalMetadataColumnCopy
	{
		string _name;
		DataType _dataType;
		int _length;
		int _precision;
		int _scale;
		int _codePage;
		bool _isReadOnly;
		bool _isKey;
		bool _isIdentity;
        /// <summary>
        /// The full constructor sets every field except IsIdentity, which stays false until it is
        /// assigned through its property.
        /// </summary>
        public ExternalMetadataColumnCopy(string name, DataType dataType, int length, int precision, int scale, int codePage, bool isReadOnly, bool isKey)
		{
			this.Name = name;
			this.DataType = dataType;
			this.Length = length;
			this.Precision = precision;
			this.Scale = scale;
			this.CodePage = codePage;
			this.IsReadOnly = isReadOnly;
			this.IsKey = isKey;
		}
        /// <summary>
        /// The shorter constructor leaves IsReadOnly, IsKey and IsIdentity at false, so callers
        /// that know those flags must set them afterwards.
        /// </summary>
        public ExternalMetadataColumnCopy(string name, DataType dataType, int length, int precision, int scale, int codePage)
		{
			this.Name = name;
			this.DataType = dataType;
			this.Length = length;
			this.Precision = precision;
			this.Scale = scale;
			this.CodePage = codePage;
		}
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
		/// <summary>
		/// DataType here is the enumeration from the DTS runtime wrapper, and the property carries
		/// the same name as that type.
		/// </summary>
		public DataType DataType
		{
			get
			{
				return _dataType;
			}
			set
			{
				_dataType = value;
			}
		}
		public int Length
		{
			get
			{
				return _length;
			}
			set
			{
				_length = value;
			}
		}
		public int Precision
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
		public int Scale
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
		public int CodePage
		{
			get
			{
				return _codePage;
			}
			set
			{
				_codePage = value;
			}
		}
		public bool IsReadOnly
		{
			get
			{
				return _isReadOnly;
			}
			set
			{
				_isReadOnly = value;
			}
		}
		public bool IsKey
		{
			get
			{
				return _isKey;
			}
			set
			{
				_isKey = value;
			}
		}
		public bool IsIdentity
		{
			get
			{
				return _isIdentity;
			}
			set
			{
				_isIdentity = value;
			}
		}
	}
}
