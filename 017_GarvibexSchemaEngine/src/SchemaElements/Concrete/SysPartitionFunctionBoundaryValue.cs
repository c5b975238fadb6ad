using System;
using System.Data;
using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    [System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public class SysPartitionFunctionBoundaryValue : SysSubEntry, IComparable
    {
        [System.Xml.Serialization.XmlIgnore]
        public bool IsValid
        { 
            get 
            { 
                return _isValid; 
            }
        }
        
        public int BoundaryID 
        {
            get 
            { 
                return _boundaryID; 
            }
            set 
            { 
                _boundaryID = value; 
            }
        }
        
        public object Value 
        {
            get 
            { 
                return _value; 
            }
            set 
            { 
                _value = value; 
            }
        }

        private bool _isValid = false;
        private int _boundaryID;
        private object _value;
    
        public SysPartitionFunctionBoundaryValue()
        {
        }

        public SysPartitionFunctionBoundaryValue(SysPartitionFunctionBoundaryValue SourceObject)
        {
            _boundaryID = SourceObject.BoundaryID;
            _value = SourceObject.Value;
        }
        
        private SysPartitionFunctionBoundaryValue(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        public override bool FromDataReader(IDataReader dataReader)
        {
            if (!dataReader.IsDBNull(10))
            {
                _boundaryID = dataReader.GetInt32(10);
                _isValid = true;
            }
            if (!dataReader.IsDBNull(11))
            {
                _value = dataReader.GetValue(11);
                _isValid = true;
            }
            
            return false;
        }

        public int CompareTo(Object obj)
        {
            if (obj is SysPartitionFunctionBoundaryValue)
            {
                var c = obj as SysPartitionFunctionBoundaryValue;
                return _boundaryID.CompareTo(c._boundaryID);
            }
            else
            throw new ArgumentException("Cannot compare an object of type SysPartitionFunctionBoundaryValue with an object of a different type", "obj");
        }
    }
}
