/*
 * Holds one column of a primary key constraint, filled from columns 7 to 12 of a data reader row.
 * IsValid becomes true once any of those columns is non-null, and instances sort by KeyOrdinal.
 */
#pragma warning disable 1591

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    using System;
    using System.Data;
	using System.Xml.Serialization;


	/// <summary>
	/// A single column inside of a Primary Key Constraint
	/// </summary>
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
	public class SysPrimaryKeyConstraintColumn : Garvibex.SchemaEngine.SchemaElements.SysSubEntry, IComparable
	{
		#region Public Properties

		/// <summary>
		/// A boolean value indicating if the object is valid (i.e. if it exists in the database)
		/// </summary>
		[XmlIgnore]
		public bool IsValid
		{
			get
			{
				return _isValid;
			}
		}
		
		public int IndexColumnID
		{
			get
			{
				return _indexColumnID;
			}
			set
			{
				_indexColumnID = value;
			}
		}
		
		public int ColumnID
		{
			get
			{
				return _columnID;
			}
			set
			{
				_columnID = value;
			}
		}
		
		public byte KeyOrdinal
		{
			get
			{
				return _keyOrdinal;
			}
			set
			{
				_keyOrdinal = value;
			}
		}
		
		public bool IsDescendingKey
		{
			get
			{
				return _isDescendingKey;
			}
			set
			{
				_isDescendingKey = value;
			}
		}
		
		public bool IsIncludedColumn
		{
			get
			{
				return _isIncludedColumn;
			}
			set
			{
				_isIncludedColumn = value;
			}
		}
		
		public byte PartitionOrdinal
		{
			get
			{
				return _partitionOrdinal;
			}
			set
			{
				_partitionOrdinal = value;
			}
		}
		
		#endregion


		#region Private Members
		
		/// <summary>
		/// Remains false when all of columns 7 to 12 are null, which lets an owner drop rows that
		/// carry no key column.
		/// </summary>
		private bool _isValid = false;
        private int _indexColumnID;
        private int _columnID;
        private byte _keyOrdinal;
        private bool _isDescendingKey;
        private bool _isIncludedColumn;
        private byte _partitionOrdinal;
        
		#endregion

		#region Public Members
		
		public SysPrimaryKeyConstraintColumn()
		{
		}
		
		/// <summary>
		/// Copies all six column fields, but IsValid keeps its default of false in the copy.
		/// </summary>
		public SysPrimaryKeyConstraintColumn(SysPrimaryKeyConstraintColumn SourceObject)
		{
			
			_indexColumnID = SourceObject.IndexColumnID;
			_columnID = SourceObject.ColumnID;
			_keyOrdinal = SourceObject.KeyOrdinal;
			_isDescendingKey = SourceObject.IsDescendingKey;
			_isIncludedColumn = SourceObject.IsIncludedColumn;
			_partitionOrdinal = SourceObject.PartitionOrdinal;
		}
		
		private SysPrimaryKeyConstraintColumn(IDataReader DataReader)
		{
		    FromDataReader(DataReader);
		}

	    /// <summary>
	    /// Reads the current row only and never advances the reader. Each non-null column sets its
	    /// field and marks the entry valid, and null columns keep their defaults. The return value
	    /// is always false.
	    /// </summary>
	    public override bool FromDataReader(IDataReader dataReader)
	    {
            if (!dataReader.IsDBNull(7)) { _indexColumnID = dataReader.GetInt32(7); _isValid = true; }
            if (!dataReader.IsDBNull(8)) { _columnID = dataReader.GetInt32(8); _isValid = true; }
            // The key ordinal is read as a byte and drives sort order in CompareTo.
            if (!dataReader.IsDBNull(9)) { _keyOrdinal = dataReader.GetByte(9); _isValid = true; }
            if (!dataReader.IsDBNull(10)) { _isDescendingKey = dataReader.GetBoolean(10); _isValid = true; }
            if (!dataReader.IsDBNull(11)) { _isIncludedColumn = dataReader.GetBoolean(11); _isValid = true; }
            if (!dataReader.IsDBNull(12)) { _partitionOrdinal = dataReader.GetByte(12); _isValid = true; }
			
			return false;
		}
	    
	    /// <summary>
	    /// Compares by KeyOrdinal only, so ordinals 2 and 1 sort as 1, 2, and equal ordinals
	    /// compare as 0. A null or any other type throws ArgumentException.
	    /// </summary>
	    public int CompareTo(Object obj)
	    {
	        if (obj is SysPrimaryKeyConstraintColumn)
	        {
	            SysPrimaryKeyConstraintColumn typedEntry = obj as SysPrimaryKeyConstraintColumn;
	            return this._keyOrdinal.CompareTo(typedEntry._keyOrdinal);
	        }
	        throw new ArgumentException("Cannot compare an object of type SysPrimaryKeyConstraintColumn with an object of a different type", "obj");
	    }
		#endregion
	}
}  

#pragma warning restore 1591
