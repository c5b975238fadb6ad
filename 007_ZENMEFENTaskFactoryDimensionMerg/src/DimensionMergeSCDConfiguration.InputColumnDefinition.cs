using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    public partial class DimensionMergeSCDConfiguration
    {
        /// <summary>
        /// One existing dimension column: its SCD type, the source system and special members
        /// columns mapped to it, how strings compare, and its audit values.
        /// </summary>
        public partial class InputColumnDefinition
        {
            private ColumnInformation _existingDimensionInfo;
            private int _existingDimensionSortKeyPosition;
            private SCDColumnType _scdColumnType;
            private string _sourceSystemColumnName;
            private int _sourceSystemLineageID = -1;
            private string _specialMembersColumnName;
            private int _specialMembersLineageID = -1;
            private bool _allowNulls;
            private int _stringComparisonCultureID;
            private bool _stringComparisonIgnoresCase = true;
            private bool _stringComparisonIgnoresLeadingAndTrailingSpaces = true;
            private string _auditValueVariable;
            private string _auditValueUnspecifiedString;
            private decimal _auditValueUnspecifiedInteger;
            private DateTime _auditValueUnspecifiedDateTime = DateTime.MinValue;

            public InputColumnDefinition()
            {
                _existingDimensionInfo = new ColumnInformation();
                _scdColumnType = SCDColumnType.NotUsed;
                ExistingDimensionBufferIndex = -1;
                SourceSystemBufferIndex = -1;
                SpecialMembersBufferIndex = -1;
            }

            public InputColumnDefinition(string name, int lineageID, SCDColumnType scdColumnType, DataType dataType, int length, int precision, int scale, int codePage, int sortKeyPosition)
                : this()
            {
                _existingDimensionInfo = new ColumnInformation(name, lineageID, dataType, length, precision, scale, codePage);
                _scdColumnType = scdColumnType ?? SCDColumnType.NotUsed;
                _existingDimensionSortKeyPosition = sortKeyPosition;
            }

            public ColumnInformation ExistingDimensionColumnInformation { get { return _existingDimensionInfo; } }
            public string ExistingDimensionColumnName { get { return _existingDimensionInfo.Name; } set { _existingDimensionInfo.Name = value; } }
            public int ExistingDimensionLineageID { get { return _existingDimensionInfo.LineageID; } set { _existingDimensionInfo.LineageID = value; } }
            public int ExistingDimensionSortKeyPosition { get { return _existingDimensionSortKeyPosition; } set { _existingDimensionSortKeyPosition = value; } }
            public DataType DataType { get { return _existingDimensionInfo.DataType; } }
            public int Length { get { return _existingDimensionInfo.Length; } }
            public int Precision { get { return _existingDimensionInfo.Precision; } }
            public int Scale { get { return _existingDimensionInfo.Scale; } }
            public int CodePage { get { return _existingDimensionInfo.CodePage; } }

            public void SetDataType(DataType dataType, int length, int precision, int scale, int codePage)
            {
                _existingDimensionInfo.SetDataType(dataType, length, precision, scale, codePage);
            }

            public SCDColumnType SCDColumnType { get { return _scdColumnType; } set { _scdColumnType = value ?? SCDColumnType.NotUsed; } }
            public SCDColumnTypeValue SCDColumnTypeValue { get { return _scdColumnType.TypeValue; } }
            public bool AllowNulls { get { return _allowNulls; } set { _allowNulls = value; } }

            public string SourceSystemColumnName { get { return _sourceSystemColumnName; } set { _sourceSystemColumnName = value; } }
            public int SourceSystemLineageID { get { return _sourceSystemLineageID; } }
            public bool SourceSystemIsMapped { get { return _sourceSystemLineageID >= 0 && !string.IsNullOrEmpty(_sourceSystemColumnName); } }

            public string SpecialMembersColumnName { get { return _specialMembersColumnName; } set { _specialMembersColumnName = value; } }
            public int SpecialMembersLineageID { get { return _specialMembersLineageID; } }
            public bool SpecialMembersIsMapped { get { return _specialMembersLineageID >= 0 && !string.IsNullOrEmpty(_specialMembersColumnName); } }

            public void MapSourceSystemColumn(string columnName, int lineageID)
            {
                _sourceSystemColumnName = columnName;
                _sourceSystemLineageID = lineageID;
            }

            public void UnmapSourceSystemColumn()
            {
                MapSourceSystemColumn(null, -1);
            }

            public void MapSpecialMembersColumn(string columnName, int lineageID)
            {
                _specialMembersColumnName = columnName;
                _specialMembersLineageID = lineageID;
            }

            public void UnmapSpecialMembersColumn()
            {
                MapSpecialMembersColumn(null, -1);
            }

            /// <summary>The existing dimension column always counts as mapped to its own input.</summary>
            public bool GetIsMapped(Input_Type inputType)
            {
                switch (inputType)
                {
                    case Input_Type.Source_System: return SourceSystemIsMapped;
                    case Input_Type.Special_Members: return SpecialMembersIsMapped;
                    default: return true;
                }
            }

            // Runtime: where this column sits in each input's buffer (-1: not there).
            public int ExistingDimensionBufferIndex { get; set; }
            public int SourceSystemBufferIndex { get; set; }
            public int SpecialMembersBufferIndex { get; set; }
            public bool SourceSystemIsInBuffer { get { return SourceSystemBufferIndex >= 0; } }
            public bool SpecialMembersIsInBuffer { get { return SpecialMembersBufferIndex >= 0; } }

            public int GetBufferIndex(Input_Type inputType)
            {
                switch (inputType)
                {
                    case Input_Type.Source_System: return SourceSystemBufferIndex;
                    case Input_Type.Special_Members: return SpecialMembersBufferIndex;
                    default: return ExistingDimensionBufferIndex;
                }
            }

            public bool IsInBuffer(Input_Type inputType)
            {
                return GetBufferIndex(inputType) >= 0;
            }

            public int StringComparisonCultureID { get { return _stringComparisonCultureID; } set { _stringComparisonCultureID = value; } }

            /// <summary>The culture strings are upper-cased in; the invariant culture when no (or an unknown) ID is set.</summary>
            public CultureInfo StringComparisonCultureInfo
            {
                get
                {
                    if (_stringComparisonCultureID <= 0) return CultureInfo.InvariantCulture;
                    try { return CultureInfo.GetCultureInfo(_stringComparisonCultureID); }
                    catch (ArgumentException) { return CultureInfo.InvariantCulture; }
                }
            }

            public bool StringComparisonIgnoresCase { get { return _stringComparisonIgnoresCase; } set { _stringComparisonIgnoresCase = value; } }
            public bool StringComparisonIgnoresLeadingAndTrailingSpaces { get { return _stringComparisonIgnoresLeadingAndTrailingSpaces; } set { _stringComparisonIgnoresLeadingAndTrailingSpaces = value; } }

            public string AuditValueVariable { get { return _auditValueVariable; } set { _auditValueVariable = value; } }
            public string AuditValueUnspecifiedString { get { return _auditValueUnspecifiedString; } set { _auditValueUnspecifiedString = value; } }
            public decimal AuditValueUnspecifiedInteger { get { return _auditValueUnspecifiedInteger; } set { _auditValueUnspecifiedInteger = value; } }
            public DateTime AuditValueUnspecifiedDateTime { get { return _auditValueUnspecifiedDateTime; } set { _auditValueUnspecifiedDateTime = value; } }

            // Runtime: the audit value read from the variable, and the value written where no audit applies.
            public object AuditValue { get; set; }
            public object AuditValueUnspecified { get; set; }
        }

        public partial class InputColumnDefinitionList
        {
            /// <summary>Orders the columns by their position in the existing dimension's sort key (unsorted columns last).</summary>
            public void SortBySortKeyPosition()
            {
                var ordered = this.OrderBy(icd => icd.ExistingDimensionSortKeyPosition == 0 ? int.MaxValue : Math.Abs(icd.ExistingDimensionSortKeyPosition)).ToList();
                Clear();
                AddRange(ordered);
            }

            /// <summary>The key of the buffer's current row: the columns' comparable values, written by the type handler map.</summary>
            public byte[] ToByteArray(PipelineBuffer buffer, Input_Type inputType)
            {
                var values = new List<object>(Count);
                foreach (InputColumnDefinition icd in this)
                {
                    object value = buffer.IsNull(icd.GetBufferIndex(inputType)) ? null : icd.GetValue(buffer, inputType);
                    if (value is string && TreatGuidsAsSqlGuids && icd.DataType == DataType.DT_GUID)
                        value = new System.Data.SqlTypes.SqlGuid((string)value);
                    values.Add(value);
                }
                return TypeHandlerMap.Write(values);
            }
        }
    }
}
