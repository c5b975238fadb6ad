using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Text;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Properties;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Comparison;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    [System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysPartitionFunction : SysEntry
    {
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
        
        public int FunctionID 
        {
            get 
            { 
                return _functionID; 
            }
            set 
            { 
                _functionID = value; 
            }
        }
        
        public string Type 
        {
            get 
            { 
                return _type; 
            }
            set 
            { 
                _type = value; 
            }
        }
        
        public bool BoundaryValueOnRight 
        {
            get 
            { 
                return _boundaryValueOnRight; 
            }
            set 
            { 
                _boundaryValueOnRight = value; 
            }
        }
        
        public byte SystemTypeID 
        {
            get 
            { 
                return _systemTypeID; 
            }
            set 
            { 
                _systemTypeID = value; 
            }
        }
        
        public short MaxLength 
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
        
        public string CollationName 
        {
            get 
            { 
                return _collationName; 
            }
            set 
            { 
                _collationName = value; 
            }
        }
        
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
        
        public List<SysPartitionFunctionBoundaryValue> PartitionFunctionBoundaryValues 
        {
            get 
            { 
                return _partitionFunctionBoundaryValues; 
            }
            set 
            { 
                _partitionFunctionBoundaryValues = value; 
            }
        }

        private string _name = String.Empty;
        private int _functionID;
        private string _type = String.Empty;
        private bool _boundaryValueOnRight;
        private byte _systemTypeID;
        private short _maxLength;
        private byte _precision;
        private byte _scale;
        private string _collationName = String.Empty;
        private int _userTypeID;
        private List<SysPartitionFunctionBoundaryValue> _partitionFunctionBoundaryValues = new List<SysPartitionFunctionBoundaryValue>();
    
        public SysPartitionFunction()
        {
        }

        public SysPartitionFunction(SysPartitionFunction SourceObject)
        {
            Container = SourceObject.Container;

            _name = SourceObject.Name;
            _functionID = SourceObject.FunctionID;
            _type = SourceObject.Type;
            _boundaryValueOnRight = SourceObject.BoundaryValueOnRight;
            _systemTypeID = SourceObject.SystemTypeID;
            _maxLength = SourceObject.MaxLength;
            _precision = SourceObject.Precision;
            _scale = SourceObject.Scale;
            _collationName = SourceObject.CollationName;
            _userTypeID = SourceObject.UserTypeID;
            
            for (int i = 0; i < SourceObject.PartitionFunctionBoundaryValues.Count; i++)
                _partitionFunctionBoundaryValues.Add(new SysPartitionFunctionBoundaryValue(SourceObject.PartitionFunctionBoundaryValues[i]));
        }
        
        private SysPartitionFunction(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        public override bool FromDataReader(IDataReader dataReader)
        {
            if (!dataReader.IsDBNull(0))
                _name = dataReader.GetString(0);
            if (!dataReader.IsDBNull(1))
                _functionID = dataReader.GetInt32(1);
            if (!dataReader.IsDBNull(2))
                _type = dataReader.GetString(2);
            if (!dataReader.IsDBNull(3))
                _boundaryValueOnRight = dataReader.GetBoolean(3);
            if (!dataReader.IsDBNull(4))
                _systemTypeID = dataReader.GetByte(4);
            if (!dataReader.IsDBNull(5))
                _maxLength = dataReader.GetInt16(5);
            if (!dataReader.IsDBNull(6))
                _precision = dataReader.GetByte(6);
            if (!dataReader.IsDBNull(7))
                _scale = dataReader.GetByte(7);
            if (!dataReader.IsDBNull(8))
                _collationName = dataReader.GetString(8);
            if (!dataReader.IsDBNull(9))
                _userTypeID = dataReader.GetInt32(9);

            var boundaryvalue = new SysPartitionFunctionBoundaryValue();
            boundaryvalue.FromDataReader(dataReader);
            if (boundaryvalue.IsValid == true)
                _partitionFunctionBoundaryValues.Add(boundaryvalue);
            int curId = dataReader.GetInt32(1);
            while (dataReader.Read())
            {
                if (dataReader.GetInt32(1) != curId) return false;
                boundaryvalue = new SysPartitionFunctionBoundaryValue();
                boundaryvalue.FromDataReader(dataReader);
                if (boundaryvalue.IsValid == true)
                    _partitionFunctionBoundaryValues.Add(boundaryvalue);
            }

            return true;
        }
        
        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysPartitionFunction))
            {
                differenceFields = null;
                return false;
            }
            
            var entryToCompare = (entry as SysPartitionFunction);
            
            List<SchemaDifferenceField> diffList = null;
            
            bool result = true;
        
            if (!ComparisonHelper.CompareString(_name, entryToCompare._name, options.UseCaseSensitiveMatching))
            {
                if (diffList == null) diffList = new List<SchemaDifferenceField>();
                diffList.Add(new SchemaDifferenceField("Name", "name", _name, entryToCompare._name, FieldDifferenceType.MainEntry));
                result = false;
            }
                                                                                                                
            if (!ComparisonHelper.CompareString(_type, entryToCompare._type, options.UseCaseSensitiveMatching))
            {
                if (diffList == null) diffList = new List<SchemaDifferenceField>();
                diffList.Add(new SchemaDifferenceField("Type", "type", _type, entryToCompare._type, FieldDifferenceType.MainEntry));
                result = false;
            }
        
            if (!options.IgnoreBoundaryValueAlignments && _boundaryValueOnRight != entryToCompare._boundaryValueOnRight)
            {
                if (diffList == null) diffList = new List<SchemaDifferenceField>();
                diffList.Add(new SchemaDifferenceField("BoundaryValueOnRight", "boundary_value_on_right", _boundaryValueOnRight.ToString(), entryToCompare._boundaryValueOnRight.ToString(), FieldDifferenceType.MainEntry));
                result = false;
            }
                                                                                                                
            if (_systemTypeID != entryToCompare._systemTypeID)
            {
                if (diffList == null) diffList = new List<SchemaDifferenceField>();
                diffList.Add(new SchemaDifferenceField("SystemTypeID", "system_type_id", _systemTypeID.ToString(), entryToCompare._systemTypeID.ToString(), FieldDifferenceType.MainEntry));
                result = false;
            }
        
            if (!options.IgnoreMaxLength && _maxLength != entryToCompare._maxLength)
            {
                if (diffList == null) diffList = new List<SchemaDifferenceField>();
                diffList.Add(new SchemaDifferenceField("MaxLength", "max_length", _maxLength.ToString(), entryToCompare._maxLength.ToString(), FieldDifferenceType.MainEntry));
                result = false;
            }
        
            if (!options.IgnorePrecisionAndScale && _precision != entryToCompare._precision)
            {
                if (diffList == null) diffList = new List<SchemaDifferenceField>();
                diffList.Add(new SchemaDifferenceField("Precision", "precision", _precision.ToString(), entryToCompare._precision.ToString(), FieldDifferenceType.MainEntry));
                result = false;
            }
        
            if (!options.IgnorePrecisionAndScale && _scale != entryToCompare._scale)
            {
                if (diffList == null) diffList = new List<SchemaDifferenceField>();
                diffList.Add(new SchemaDifferenceField("Scale", "scale", _scale.ToString(), entryToCompare._scale.ToString(), FieldDifferenceType.MainEntry));
                result = false;
            }

            if (!options.IgnoreCollations && !ComparisonHelper.CompareString(_collationName, entryToCompare._collationName, options.UseCaseSensitiveMatching))
            {
                if (!_collationName.Equals(this.Container.DefaultCollation, StringComparison.OrdinalIgnoreCase) ||
                    !entryToCompare._collationName.Equals(entryToCompare.Container.DefaultCollation, StringComparison.OrdinalIgnoreCase))
                {
                    if (diffList == null) diffList = new List<SchemaDifferenceField>();
                    diffList.Add(new SchemaDifferenceField("CollationName", "collation_name", _collationName, entryToCompare._collationName, FieldDifferenceType.MainEntry));
                    result = false;
                }
            }

            if (_userTypeID != entryToCompare._userTypeID)
            {
                if (diffList == null) diffList = new List<SchemaDifferenceField>();
                diffList.Add(new SchemaDifferenceField("UserTypeID", "user_type_id", _userTypeID.ToString(), entryToCompare._userTypeID.ToString(), FieldDifferenceType.MainEntry));
                result = false;
            }
        
            if (_partitionFunctionBoundaryValues.Count != entryToCompare._partitionFunctionBoundaryValues.Count)
            {
                if (diffList == null) diffList = new List<SchemaDifferenceField>();
                diffList.Add(new SchemaDifferenceField("BoundaryValue Count", "BoundaryValue Count", _partitionFunctionBoundaryValues.Count.ToString(), entryToCompare._partitionFunctionBoundaryValues.Count.ToString(), FieldDifferenceType.SubEntryCount));
                result = false;
            }
            else
            {
                _partitionFunctionBoundaryValues.Sort();
                entryToCompare._partitionFunctionBoundaryValues.Sort();

                for (int i = 0; i < _partitionFunctionBoundaryValues.Count; i++)
                {
                    var subEntryInstance = _partitionFunctionBoundaryValues[i];
                    var subEntryInstanceToCompare = entryToCompare._partitionFunctionBoundaryValues[i];
                    
                    if (!ComparisonHelper.CompareString(subEntryInstance.Value.ToString(), subEntryInstanceToCompare.Value.ToString(), options.UseCaseSensitiveMatching))
                    {
                        if (diffList == null) diffList = new List<SchemaDifferenceField>();
                        diffList.Add(new SchemaDifferenceField("Value (SubObject " + i.ToString() + ")", "value (SubObject " + i.ToString() + ")", subEntryInstance.Value.ToString(), subEntryInstanceToCompare.Value.ToString(), FieldDifferenceType.SubEntry));
                        result = false;
                    }
                }
            }
        
            differenceFields = diffList;
            return result;
        }
        
        [System.Xml.Serialization.XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                var result = new List<SysEntry>();

                var type = Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID) as SysEntry;
                if ( type != null ) result.Add( type );
                
                return result;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        internal override SysEntry ParentObjectInternal
        {
            get
            {
                return null;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public override int ObjectMajorId
        {
            get
            {
                return _functionID;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public override int ObjectMinorId
        {
            get
            {
                return 0;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public override string ObjectName
        {
            get
            {
                return _name;
            }
        }

        [System.Xml.Serialization.XmlIgnore]
        public override int ParentObjectMajorId
        {
            get
            {
                return 0;
            }
        }

        [System.Xml.Serialization.XmlIgnore]
        public override int ObjectSchemaId
        {
            get
            {
                return 0;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public override int ObjectPrincipalId
        {
            get
            {
                return 0;
            }
        }

        [System.Xml.Serialization.XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return DatabaseObjectClass.PartitionFunction;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.PartitionFunction;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2005;
            }
        }
        
        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return true;
        }
               
        [System.Xml.Serialization.XmlIgnore]
        public override bool RequiresDependencyChecking
        {
            get
            {
                return false;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public override string RepresentativeNoun
        {
            get
            {
                return "Partition Function";
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public override string RepresentativePlural
        {
            get
            {
                return "Partition Functions";
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public override Image Icon
        {
            get
            {
                return Resources.SysPartitionFunction;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public override bool IsComparable
        {
            get
            {
                return true;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public override bool HasOwner
        {
            get
            {
                return false;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public override bool IsSchemaScoped
        {
            get
            {
                return false;
            }
        }
        
        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (options == null)
            {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }

            var sb = new StringBuilder(256);
            var warnings = new List<ScriptGenerationWarning>(0);

            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    sb.Append("DROP PARTITION FUNCTION ");
                    sb.Append(_name.DelimitSqlIdentifier());
                    break;
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    sb.Append("CREATE PARTITION FUNCTION ");
                    sb.Append(_name.DelimitSqlIdentifier());
                    sb.Append(" (");
                    var objectname = Container.GetClassedObjectName(DatabaseObjectClass.Type, _userTypeID);
                    sb.Append(objectname);
                    sb.AppendLine(")");
                    sb.Append("AS RANGE ");
                    sb.AppendLine(_boundaryValueOnRight ? "RIGHT" : "LEFT");
                    sb.AppendLine("FOR VALUES (");

                    _partitionFunctionBoundaryValues.Sort();
                    bool first = true;
                    foreach (var partitionFuncBoundVal in _partitionFunctionBoundaryValues)
                    {
                        if (!first) sb.AppendLine(",");
                        else first = false;

                        sb.Append("  ");
                        sb.Append(SqlObjectFormatter.GetFormattedSql(partitionFuncBoundVal.Value, objectname, false));                        
                    }
                    
                    sb.Append(")");

                    break;
            }

            return new ScriptStorage(new string[] {sb.ToString()}, warnings, this, serverVersion, generationType);
        }
        
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            var sb = new StringBuilder(128);
            
            sb.Append("SELECT * FROM [sys].[partition_functions] ");
            sb.Append("WHERE ");
            sb.Append("[name] = '");
            sb.Append( _name.EscapeSqlQuotes() );
            sb.Append("'");
                        
            return sb.ToString();
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                var compatibilitylevel = DatabaseServerVersion.SqlServer2005;

                if (_systemTypeID != _userTypeID)
                    compatibilitylevel = DatabaseServerVersion.SqlServer2008;

                return compatibilitylevel;
            }
        }
        
        public override bool IsSupportedOnAzure
        {
            get
            {
                return false;
            }
        }
    }
}
