using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// The kinds of inputs, outputs and columns the configuration works with, and the special
    /// columns the component adds to its outputs.
    /// </summary>
    public partial class DimensionMergeSCDConfiguration
    {
        public enum Input_Type
        {
            Existing_Dimension,
            Source_System,
            Special_Members
        }

        public enum Output_Type
        {
            Unchanged,
            New,
            Deleted,
            Updated_SCD1,
            Expired_SCD2_with_SCD1_Changes,
            New_SCD2,
            Invalid_Input,
            Auditing,
            Statistics
        }

        public enum DebugMessageType
        {
            API,
            Status,
            Threading,
            BKMatching,
            BKInput,
            SCDProcessing,
            Output
        }

        /// <summary>The groups an SCD column type can belong to.</summary>
        public enum SCDColumnTypeGroup
        {
            None,
            Used,
            Auditing,
            SourceSystemCanMapTo,
            SourceSystemMustMapTo,
            SpecialMembersCanMapTo,
            SpecialMembersMustMapTo
        }

        /// <summary>The stored value of each SCD column type.</summary>
        public enum SCDColumnTypeValue
        {
            NotUsed = 0,
            BusinessKey = 1,
            SCD1 = 2,
            SCD2 = 3,
            SurrogateKey = 4,
            SCD2EffectiveDate = 5,
            SCD2ExpiryDate = 6,
            SCD2CurrentRecord = 7,
            InferredMemberIndicator = 8,
            AuditColumnLastChanged = 9,
            AuditColumnRowAdded = 10,
            AuditColumnSCD1Update = 11,
            AuditColumnSCD2Change = 12
        }

        /// <summary>
        /// How an existing dimension column takes part in the merge. One instance per type, so
        /// instances compare by reference.
        /// </summary>
        public sealed class SCDColumnType
        {
            private static readonly List<SCDColumnType> _all = new List<SCDColumnType>();

            private static readonly SCDColumnTypeGroup[] Mapped = { SCDColumnTypeGroup.Used, SCDColumnTypeGroup.SourceSystemCanMapTo, SCDColumnTypeGroup.SpecialMembersCanMapTo };
            private static readonly SCDColumnTypeGroup[] Housekeeping = { SCDColumnTypeGroup.Used, SCDColumnTypeGroup.SpecialMembersCanMapTo };
            private static readonly SCDColumnTypeGroup[] Audit = { SCDColumnTypeGroup.Used, SCDColumnTypeGroup.Auditing };

            public static readonly SCDColumnType NotUsed = new SCDColumnType(SCDColumnTypeValue.NotUsed, "Not Used", int.MaxValue, null);
            public static readonly SCDColumnType BusinessKey = new SCDColumnType(SCDColumnTypeValue.BusinessKey, "Business Key", int.MaxValue, null,
                SCDColumnTypeGroup.Used, SCDColumnTypeGroup.SourceSystemCanMapTo, SCDColumnTypeGroup.SourceSystemMustMapTo, SCDColumnTypeGroup.SpecialMembersCanMapTo, SCDColumnTypeGroup.SpecialMembersMustMapTo);
            public static readonly SCDColumnType SCD1 = new SCDColumnType(SCDColumnTypeValue.SCD1, "SCD 1", int.MaxValue, null, Mapped);
            public static readonly SCDColumnType SCD2 = new SCDColumnType(SCDColumnTypeValue.SCD2, "SCD 2", int.MaxValue, null, Mapped);
            public static readonly SCDColumnType SurrogateKey = new SCDColumnType(SCDColumnTypeValue.SurrogateKey, "Surrogate Key", 1, SSISUtility.DataTypeList.IntegralValued.Concat(new[] { DataType.DT_NUMERIC, DataType.DT_DECIMAL, DataType.DT_GUID }), Mapped);
            public static readonly SCDColumnType SCD2EffectiveDate = new SCDColumnType(SCDColumnTypeValue.SCD2EffectiveDate, "SCD 2 Effective Date", 1, SSISUtility.DataTypeList.DateValued, Housekeeping);
            public static readonly SCDColumnType SCD2ExpiryDate = new SCDColumnType(SCDColumnTypeValue.SCD2ExpiryDate, "SCD 2 Expiry Date", 1, SSISUtility.DataTypeList.DateValued, Housekeeping);
            public static readonly SCDColumnType SCD2CurrentRecord = new SCDColumnType(SCDColumnTypeValue.SCD2CurrentRecord, "SCD 2 Current", 1, FlagTypes(), Housekeeping);
            public static readonly SCDColumnType InferredMemberIndicator = new SCDColumnType(SCDColumnTypeValue.InferredMemberIndicator, "Inferred Member Indicator", 1, FlagTypes(), Housekeeping);
            public static readonly SCDColumnType AuditColumnLastChanged = new SCDColumnType(SCDColumnTypeValue.AuditColumnLastChanged, "Audit Key for Last Change", 1, null, Audit);
            public static readonly SCDColumnType AuditColumnRowAdded = new SCDColumnType(SCDColumnTypeValue.AuditColumnRowAdded, "Audit Key for Add", 1, null, Audit);
            public static readonly SCDColumnType AuditColumnSCD1Update = new SCDColumnType(SCDColumnTypeValue.AuditColumnSCD1Update, "Audit Key for Last SCD1 Change", 1, null, Audit);
            public static readonly SCDColumnType AuditColumnSCD2Change = new SCDColumnType(SCDColumnTypeValue.AuditColumnSCD2Change, "Audit Key for Last SCD2 Change", 1, null, Audit);

            private readonly List<DataType> _allowedDataTypes;
            private readonly List<SCDColumnTypeGroup> _groups;

            private SCDColumnType(SCDColumnTypeValue value, string name, int maxUsageCount, IEnumerable<DataType> allowedDataTypes, params SCDColumnTypeGroup[] groups)
            {
                TypeValue = value;
                Name = name;
                MaxUsageCount = maxUsageCount;
                _allowedDataTypes = allowedDataTypes == null ? null : allowedDataTypes.ToList();
                _groups = new List<SCDColumnTypeGroup>(groups);
                _all.Add(this);
            }

            private static IEnumerable<DataType> FlagTypes()
            {
                return SSISUtility.DataTypeList.BooleanValued.Concat(SSISUtility.DataTypeList.IntegralValued).Concat(SSISUtility.DataTypeList.StringValued);
            }

            public SCDColumnTypeValue TypeValue { get; private set; }
            public int Value { get { return (int)TypeValue; } }
            public string Name { get; private set; }

            /// <summary>How many existing dimension columns may have this type.</summary>
            public int MaxUsageCount { get; private set; }

            public bool AllowsDataType(DataType dataType)
            {
                return _allowedDataTypes == null || _allowedDataTypes.Contains(dataType);
            }

            public bool IsMemberOf(SCDColumnTypeGroup group)
            {
                return _groups.Contains(group);
            }

            public static List<SCDColumnType> GetAll()
            {
                return new List<SCDColumnType>(_all);
            }

            /// <summary>The type with the given stored value; NotUsed for an unknown value.</summary>
            public static SCDColumnType GetItem(int value)
            {
                return _all.FirstOrDefault(t => t.Value == value) ?? NotUsed;
            }

            /// <summary>The type with the given name (display or value name); NotUsed when none fits.</summary>
            public static SCDColumnType GetItem(string name)
            {
                return _all.FirstOrDefault(t => string.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase)
                    || string.Equals(t.TypeValue.ToString(), name, StringComparison.OrdinalIgnoreCase)) ?? NotUsed;
            }

            public override string ToString()
            {
                return Name;
            }
        }

        /// <summary>A column the component itself fills on one or more outputs.</summary>
        public sealed class OutputSpecialColumn
        {
            private static readonly List<OutputSpecialColumn> _all = new List<OutputSpecialColumn>();

            private OutputSpecialColumn(string name, DataType dataType, int length, params Output_Type[] applicableOutputs)
            {
                Name = name;
                DataType = dataType;
                Length = length;
                ApplicableOutputs = new List<Output_Type>(applicableOutputs);
                _all.Add(this);
            }

            public string Name { get; private set; }
            public DataType DataType { get; private set; }
            public int Length { get; private set; }
            public int Precision { get { return 0; } }
            public int Scale { get { return 0; } }
            public int CodePage { get { return 0; } }
            public List<Output_Type> ApplicableOutputs { get; private set; }

            private static OutputSpecialColumn Audit(string name, DataType dataType, int length)
            {
                return new OutputSpecialColumn(name, dataType, length, Output_Type.Auditing);
            }

            private static readonly OutputSpecialColumn _rowChangeReason = new OutputSpecialColumn("Row Change Reason", DataType.DT_WSTR, 255, Output_Type.New, Output_Type.Updated_SCD1, Output_Type.Expired_SCD2_with_SCD1_Changes, Output_Type.New_SCD2);
            private static readonly OutputSpecialColumn _invalidInput = new OutputSpecialColumn("Invalid Input Source", DataType.DT_WSTR, 50, Output_Type.Invalid_Input);
            private static readonly OutputSpecialColumn _invalidInputErrorDesc = new OutputSpecialColumn("Invalid Input Error Description", DataType.DT_WSTR, 255, Output_Type.Invalid_Input);
            private static readonly OutputSpecialColumn _packageName = Audit("Package Name", DataType.DT_WSTR, 255);
            private static readonly OutputSpecialColumn _executionInstance = Audit("Execution Instance", DataType.DT_GUID, 0);
            private static readonly OutputSpecialColumn _machineName = Audit("Machine Name", DataType.DT_WSTR, 255);
            private static readonly OutputSpecialColumn _startTime = Audit("Start Time", DataType.DT_DBTIMESTAMP, 0);
            private static readonly OutputSpecialColumn _countInputED = Audit("Existing Dimension Rows In", DataType.DT_UI8, 0);
            private static readonly OutputSpecialColumn _countInputSM = Audit("Special Members Rows In", DataType.DT_UI8, 0);
            private static readonly OutputSpecialColumn _countInputSS = Audit("Source System Rows In", DataType.DT_UI8, 0);
            private static readonly OutputSpecialColumn _countOutputUnchanged = Audit("Unchanged Rows Out", DataType.DT_UI8, 0);
            private static readonly OutputSpecialColumn _countOutputNew = Audit("New Rows Out", DataType.DT_UI8, 0);
            private static readonly OutputSpecialColumn _countOutputDeleted = Audit("Deleted Rows Out", DataType.DT_UI8, 0);
            private static readonly OutputSpecialColumn _countOutputSCD2Expired = Audit("Expired SCD2 Rows Out", DataType.DT_UI8, 0);
            private static readonly OutputSpecialColumn _countOutputSCD2New = Audit("New SCD2 Rows Out", DataType.DT_UI8, 0);
            private static readonly OutputSpecialColumn _countOutputSCD1Updated = Audit("Updated SCD1 Rows Out", DataType.DT_UI8, 0);
            private static readonly OutputSpecialColumn _countOutputInvalidInput = Audit("Invalid Input Rows Out", DataType.DT_UI8, 0);
            private static readonly OutputSpecialColumn _timeFirstRowInED = Audit("Existing Dimension First Row Time", DataType.DT_DBTIMESTAMP, 0);
            private static readonly OutputSpecialColumn _timeLastRowInED = Audit("Existing Dimension Last Row Time", DataType.DT_DBTIMESTAMP, 0);
            private static readonly OutputSpecialColumn _timeFirstRowInSM = Audit("Special Members First Row Time", DataType.DT_DBTIMESTAMP, 0);
            private static readonly OutputSpecialColumn _timeLastRowInSM = Audit("Special Members Last Row Time", DataType.DT_DBTIMESTAMP, 0);
            private static readonly OutputSpecialColumn _timeFirstRowInSS = Audit("Source System First Row Time", DataType.DT_DBTIMESTAMP, 0);
            private static readonly OutputSpecialColumn _timeLastRowInSS = Audit("Source System Last Row Time", DataType.DT_DBTIMESTAMP, 0);
            private static readonly OutputSpecialColumn _msUntilFirstMatch = Audit("Milliseconds Until First Match", DataType.DT_I4, 0);
            private static readonly OutputSpecialColumn _cacheSizeOnFirstMatch = Audit("Row Cache Size On First Match", DataType.DT_UI8, 0);
            private static readonly OutputSpecialColumn _cacheSizeMax = Audit("Row Cache Size Maximum", DataType.DT_UI8, 0);
            private static readonly OutputSpecialColumn _cacheSizeAverage = Audit("Row Cache Size Average", DataType.DT_UI8, 0);
            private static readonly OutputSpecialColumn _msUpstream = Audit("Milliseconds Upstream Backpressure", DataType.DT_I8, 0);
            private static readonly OutputSpecialColumn _msDownstream = Audit("Milliseconds Downstream Backpressure", DataType.DT_R8, 0);
            private static readonly OutputSpecialColumn _sortOptimizationHitPercent = Audit("Sort Optimization Hit Percent", DataType.DT_UI8, 0);
            private static readonly OutputSpecialColumn _timeFirstRowOut = Audit("First Row Out Time", DataType.DT_DBTIMESTAMP, 0);
            private static readonly OutputSpecialColumn _timeLastRowOut = Audit("Last Row Out Time", DataType.DT_DBTIMESTAMP, 0);
            private static readonly OutputSpecialColumn _maxOutputRowRate = Audit("Maximum Output Row Rate", DataType.DT_UI8, 0);

            public static OutputSpecialColumn RowChangeReason() { return _rowChangeReason; }
            public static OutputSpecialColumn InvalidInput() { return _invalidInput; }
            public static OutputSpecialColumn InvalidInputErrorDesc() { return _invalidInputErrorDesc; }
            public static OutputSpecialColumn AuditOutputPackageName() { return _packageName; }
            public static OutputSpecialColumn AuditOutputExecutionInstance() { return _executionInstance; }
            public static OutputSpecialColumn AuditOutputMachineName() { return _machineName; }
            public static OutputSpecialColumn AuditOutputStartTime() { return _startTime; }
            public static OutputSpecialColumn AuditOutputCountInputED() { return _countInputED; }
            public static OutputSpecialColumn AuditOutputCountInputSM() { return _countInputSM; }
            public static OutputSpecialColumn AuditOutputCountInputSS() { return _countInputSS; }
            public static OutputSpecialColumn AuditOutputCountOutputUnchanged() { return _countOutputUnchanged; }
            public static OutputSpecialColumn AuditOutputCountOutputNew() { return _countOutputNew; }
            public static OutputSpecialColumn AuditOutputCountOutputDeleted() { return _countOutputDeleted; }
            public static OutputSpecialColumn AuditOutputCountOutputSCD2Expired() { return _countOutputSCD2Expired; }
            public static OutputSpecialColumn AuditOutputCountOutputSCD2New() { return _countOutputSCD2New; }
            public static OutputSpecialColumn AuditOutputCountOutputSCD1Updated() { return _countOutputSCD1Updated; }
            public static OutputSpecialColumn AuditOutputCountOutputInvalidInput() { return _countOutputInvalidInput; }
            public static OutputSpecialColumn AuditOutputTimeFirstRowInED() { return _timeFirstRowInED; }
            public static OutputSpecialColumn AuditOutputTimeLastRowInED() { return _timeLastRowInED; }
            public static OutputSpecialColumn AuditOutputTimeFirstRowInSM() { return _timeFirstRowInSM; }
            public static OutputSpecialColumn AuditOutputTimeLastRowInSM() { return _timeLastRowInSM; }
            public static OutputSpecialColumn AuditOutputTimeFirstRowInSS() { return _timeFirstRowInSS; }
            public static OutputSpecialColumn AuditOutputTimeLastRowInSS() { return _timeLastRowInSS; }
            public static OutputSpecialColumn AuditOutputMillisecondsUntilFirstMatch() { return _msUntilFirstMatch; }
            public static OutputSpecialColumn AuditOutputRowCacheSizeOnFirstMatch() { return _cacheSizeOnFirstMatch; }
            public static OutputSpecialColumn AuditOutputRowCacheSizeMax() { return _cacheSizeMax; }
            public static OutputSpecialColumn AuditOutputRowCacheSizeAverage() { return _cacheSizeAverage; }
            public static OutputSpecialColumn AuditOutputRowMillisecondsUpstreamBackpressure() { return _msUpstream; }
            public static OutputSpecialColumn AuditOutputRowMillisecondsDownstreamBackpressure() { return _msDownstream; }
            public static OutputSpecialColumn AuditOutputRowSortOptimizationHitPercent() { return _sortOptimizationHitPercent; }
            public static OutputSpecialColumn AuditOutputRowTimeFirstRowOut() { return _timeFirstRowOut; }
            public static OutputSpecialColumn AuditOutputRowTimeLastRowOut() { return _timeLastRowOut; }
            public static OutputSpecialColumn AuditOutputRowMaxOutputRowRate() { return _maxOutputRowRate; }

            /// <summary>The special column with the given name; null when there is none.</summary>
            public static OutputSpecialColumn GetColumn(string name)
            {
                return _all.FirstOrDefault(c => c.Name == name);
            }

            public static List<OutputSpecialColumn> GetColumns(Output_Type outputType)
            {
                return _all.Where(c => c.ApplicableOutputs.Contains(outputType)).ToList();
            }
        }

        /// <summary>One column of an output: taken from an existing dimension column, or a special column.</summary>
        public class OutputColumnDefinition
        {
            public enum OutputColumnDefinitionSourceType { FromInput, Special }

            public OutputColumnDefinition()
            {
                MappedToExistingDimensionLineageID = -1;
                LineageID = -1;
                BufferIndex = -1;
                IsWantedOnOutput = true;
            }

            public OutputColumnDefinition(OutputColumnDefinitionSourceType sourceType, int mappedToExistingDimensionLineageID, string name, bool isWantedOnOutput)
                : this()
            {
                SourceType = sourceType;
                MappedToExistingDimensionLineageID = mappedToExistingDimensionLineageID;
                Name = name;
                IsWantedOnOutput = isWantedOnOutput;
            }

            public OutputColumnDefinition(OutputSpecialColumn specialColumn)
                : this(OutputColumnDefinitionSourceType.Special, -1, specialColumn.Name, true)
            {
            }

            public OutputColumnDefinitionSourceType SourceType { get; set; }
            public int MappedToExistingDimensionLineageID { get; set; }
            public string Name { get; set; }
            public bool IsWantedOnOutput { get; set; }

            /// <summary>The ID of the output column that carries this definition (-1: none yet).</summary>
            public int LineageID { get; set; }

            /// <summary>Runtime only: the column's index in the output buffer (-1: not in the buffer).</summary>
            [System.Xml.Serialization.XmlIgnore]
            public int BufferIndex { get; set; }

            [System.Xml.Serialization.XmlIgnore]
            public bool IsInBuffer { get { return BufferIndex >= 0; } }

            public override string ToString()
            {
                return Name + " (" + LineageID + ")";
            }
        }

        /// <summary>The columns of one output, with the SCD column types it may carry.</summary>
        [CLSCompliant(false)]
        public class OutputColumnDefinitionList : List<OutputColumnDefinition>
        {
            public enum ActionIfNotAttachedType { NoAction, ReportWarning, ReportError }

            public OutputColumnDefinitionList()
                : this(SCDColumnTypeGroup.Used, ActionIfNotAttachedType.NoAction)
            {
            }

            public OutputColumnDefinitionList(SCDColumnTypeGroup canIncludeSCDColumnTypes, ActionIfNotAttachedType actionIfNotAttached)
            {
                CanIncludeSCDColumnTypes = canIncludeSCDColumnTypes;
                ActionIfNotAttached = actionIfNotAttached;
            }

            public SCDColumnTypeGroup CanIncludeSCDColumnTypes { get; set; }
            public ActionIfNotAttachedType ActionIfNotAttached { get; set; }

            public int CountWanted { get { return this.Count(d => d.IsWantedOnOutput); } }

            public bool ContainsMappingToExistingDimension(int existingDimensionLineageID)
            {
                return this.Any(d => d.SourceType == OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput && d.MappedToExistingDimensionLineageID == existingDimensionLineageID);
            }

            public bool Contains(string name)
            {
                return this.Any(d => d.Name == name);
            }

            public bool Contains(int lineageID)
            {
                return this.Any(d => d.LineageID == lineageID);
            }

            /// <summary>The definition of the output column with the given ID; null when there is none.</summary>
            public OutputColumnDefinition GetItem(int lineageID)
            {
                return this.FirstOrDefault(d => d.LineageID == lineageID);
            }

            public OutputColumnDefinition GetItemByExistingDimensionLineageID(int existingDimensionLineageID)
            {
                return this.FirstOrDefault(d => d.SourceType == OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput && d.MappedToExistingDimensionLineageID == existingDimensionLineageID);
            }

            public OutputColumnDefinition GetItemByBufferIndex(int bufferIndex)
            {
                return this.FirstOrDefault(d => d.BufferIndex == bufferIndex);
            }

            public List<OutputColumnDefinition> GetItems(OutputColumnDefinition.OutputColumnDefinitionSourceType sourceType)
            {
                return this.Where(d => d.SourceType == sourceType).ToList();
            }
        }
    }
}
