#pragma warning disable 1591
namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    using System;
    using System.Data.Common;
    using System.CodeDom.Compiler;
    using System.Data;
    using GarbeNix.Common.Sql;
    using System.Xml.Serialization;
    using Garvibex.SchemaEngine.Generation;
    using Garvibex.SchemaEngine.Configuration;
    using Garvibex.SchemaEngine.Comparison;
    using Garvibex.SchemaEngine.Enumerations;

    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public class SysIndexColumn : SysSubEntry, IComparable
    {
        bool _isValid;

        int _indexColumnID;
        int _columnID;
        byte _keyOrdinal;
        byte _partitionOrdinal;
        bool _isDescendingKey;
        bool _isIncludedColumn;

        /// <summary>
        /// Internal method to determine if this sub entry is valid or not
        /// </summary>
        [XmlIgnore]
        public bool IsValid
        {
            get { return _isValid; }
        }

        /// <summary>
        /// Gets or sets the identification number of the index column. Is unique within the
        /// table in SQL Server 2005.
        /// </summary>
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

        /// <summary>
        /// Gets or sets the identification number of the column within the table or view.
        /// column_id + table or view is unique.
        /// </summary>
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

        /// <summary>
        /// Gets or sets the ordinal (1-based) position of the column in the index definition.
        /// Is 0 if the index is XML, or if the column is a nonkey column in a nonclustered
        /// index, or if the column is an XML index path column.
        /// </summary>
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

        /// <summary>
        /// Gets or sets the ordinal (1-based) position of the column in the partitioning
        /// column list. 0 = The column is not part of the partitioning key.
        /// </summary>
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

        /// <summary>
        /// Gets or sets the index column sort order. 0 = Ascending. 1 = Descending.
        /// </summary>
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

        /// <summary>
        /// Gets or sets the column is used for EXCLUDE or INCLUDE. 0 = The column is a key
        /// column or is part of a path in an XML index. 1 = The column is used for EXCLUDE
        /// or INCLUDE or is part of a path in a selective XML index.
        /// </summary>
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


        public SysIndexColumn()
        {
        }

        public SysIndexColumn(SysIndexColumn SourceObject)
        {
            _indexColumnID = SourceObject.IndexColumnID;
            _columnID = SourceObject.ColumnID;
            _keyOrdinal = SourceObject.KeyOrdinal;
            _partitionOrdinal = SourceObject.PartitionOrdinal;
            _isDescendingKey = SourceObject.IsDescendingKey;
            _isIncludedColumn = SourceObject.IsIncludedColumn;
        }

        SysIndexColumn(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        public override bool FromDataReader(IDataReader dataReader)
        {

            if (!dataReader.IsDBNull(17))
            {
                _indexColumnID = dataReader.GetInt32(17);
                _isValid = true;
            }

            if (!dataReader.IsDBNull(18))
            {
                _columnID = dataReader.GetInt32(18);
                _isValid = true;
            }

            if (!dataReader.IsDBNull(19))
            {
                _keyOrdinal = dataReader.GetByte(19);
                _isValid = true;
            }

            if (!dataReader.IsDBNull(20))
            {
                _partitionOrdinal = dataReader.GetByte(20);
                _isValid = true;
            }

            if (!dataReader.IsDBNull(21))
            {
                _isDescendingKey = dataReader.GetBoolean(21);
                _isValid = true;
            }

            if (!dataReader.IsDBNull(22))
            {
                _isIncludedColumn = dataReader.GetBoolean(22);
                _isValid = true;
            }

            return false;

        }
        #region IComparable Members

        /// <summary>
        /// Method that allows collections to be sorted
        /// </summary>
        /// <param name="obj">Object To Compare</param>
        /// <returns>Equality/In-Equality</returns>
        public int CompareTo(object obj)
        {
            if (obj is SysIndexColumn)
            {
                SysIndexColumn CompareTo = obj as SysIndexColumn;
                int firstCompare = _keyOrdinal.CompareTo(CompareTo._keyOrdinal);
                if (firstCompare != 0) return firstCompare;
                return _indexColumnID.CompareTo(CompareTo._indexColumnID); ;
            }
            else
                throw new ArgumentException("Cannot compare an object of type SysIndexColumn with an object of a different type", "obj");
        }

        #endregion
    }
}
#pragma warning restore 1591
