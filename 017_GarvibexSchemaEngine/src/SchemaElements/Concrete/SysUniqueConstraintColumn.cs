namespace Garvibex.SchemaEngine.SchemaElements.Concrete {
    using System;
    using System.CodeDom.Compiler;
    using System.Data;
    using System.Xml;
    using System.Xml.Serialization;
    using GarbeNix.Common.Sql;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
    public class SysUniqueConstraintColumn : SysSubEntry, IComparable {
        
        private bool _isValid = false;
        
        private int _indexColumnID = 0;
        
        private int _columnID = 0;
        
        private byte _keyOrdinal = 0;
        
        private bool _isDescendingKey = false;
        
        private bool _isIncludedColumn = false;
        
        private byte _partitionOrdinal = 0;
        
        #region Public Properties
        [System.Xml.Serialization.XmlIgnore()]
        public bool IsValid {
            get {
                return _isValid;
            }
        }
        public int IndexColumnID {
            get {
                return _indexColumnID;
            }
            set {
                _indexColumnID = value;
            }
        }
        
        public int ColumnID {
            get {
                return _columnID;
            }
            set {
                _columnID = value;
            }
        }
        
        public byte KeyOrdinal {
            get {
                return _keyOrdinal;
            }
            set {
                _keyOrdinal = value;
            }
        }
        
        public bool IsDescendingKey {
            get {
                return _isDescendingKey;
            }
            set {
                _isDescendingKey = value;
            }
        }
        
        public bool IsIncludedColumn {
            get {
                return _isIncludedColumn;
            }
            set {
                _isIncludedColumn = value;
            }
        }
        
        public byte PartitionOrdinal {
            get {
                return _partitionOrdinal;
            }
            set {
                _partitionOrdinal = value;
            }
        }
        #endregion
        
        #region Constructors
        public SysUniqueConstraintColumn() : 
                base() {
        }
        
        public SysUniqueConstraintColumn(SysUniqueConstraintColumn SourceObject) {
            this._indexColumnID = SourceObject.IndexColumnID;
            this._columnID = SourceObject.ColumnID;
            this._keyOrdinal = SourceObject.KeyOrdinal;
            this._isDescendingKey = SourceObject.IsDescendingKey;
            this._isIncludedColumn = SourceObject.IsIncludedColumn;
            this._partitionOrdinal = SourceObject.PartitionOrdinal;
        }
        
        private SysUniqueConstraintColumn(IDataReader DataReader) {
            this.FromDataReader(DataReader);
        }
        #endregion
        
        public override bool FromDataReader(System.Data.IDataReader dataReader) {
            if (dataReader.IsDBNull(7) == false) {
                _indexColumnID = dataReader.GetInt32(7);
                _isValid = true;
            }
            if (dataReader.IsDBNull(8) == false) {
                _columnID = dataReader.GetInt32(8);
                _isValid = true;
            }
            if (dataReader.IsDBNull(9) == false) {
                _keyOrdinal = dataReader.GetByte(9);
                _isValid = true;
            }
            if (dataReader.IsDBNull(10) == false) {
                _isDescendingKey = dataReader.GetBoolean(10);
                _isValid = true;
            }
            if (dataReader.IsDBNull(11) == false) {
                _isIncludedColumn = dataReader.GetBoolean(11);
                _isValid = true;
            }
            if (dataReader.IsDBNull(12) == false) {
                _partitionOrdinal = dataReader.GetByte(12);
                _isValid = true;
            }
            return false;
        }
        
        public int CompareTo(object obj) {
            SysUniqueConstraintColumn otherObject = (obj as SysUniqueConstraintColumn);
            if (otherObject != null) {
                return _keyOrdinal.CompareTo(otherObject._keyOrdinal);
            }
            else {
                throw new ArgumentException("Cannot compare an object of type SysUniqueConstraintColumn with an object of a different type", "obj");
            }
        }
    }
}
