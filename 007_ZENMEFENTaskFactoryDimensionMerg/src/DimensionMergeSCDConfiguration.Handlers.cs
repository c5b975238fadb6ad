using System;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    public partial class DimensionMergeSCDConfiguration
    {
        /// <summary>
        /// The SCD 2 dates: "now" from a variable, the gap between an expired version and the new
        /// one, and the expiry a current version carries.
        /// </summary>
        public class SCD2DateHandler
        {
            public enum GapGranularityUnitType { Millisecond, Second, Minute, Hour, Day }

            public enum GapOffsetType
            {
                Old_Ends_Two_Units_Ago_New_Starts_One_Unit_Ago,
                Old_Ends_One_Unit_Ago_New_Starts_Now,
                Old_Ends_Now_New_Starts_One_Unit_From_Now
            }

            public enum DesiredExpirySettingForCurrentRecordType
            {
                MS_SQL_DateTime_Max,
                MS_SQL_SmallDateTime_Max,
                Null_Value,
                Specified_Date,
                Variable
            }

            internal const string PROPNAME_NOW_VARIABLE = "SCD2 Now Variable";
            internal const string PROPNAME_GAP_UNIT = "SCD2 Gap Granularity Unit";
            internal const string PROPNAME_GAP_OFFSET = "SCD2 Gap Offset";
            internal const string PROPNAME_EXPIRY_SETTING = "SCD2 Current Record Expiry Setting";
            internal const string PROPNAME_EXPIRY_DATE = "SCD2 Current Record Expiry Date";
            internal const string PROPNAME_EXPIRY_VARIABLE = "SCD2 Current Record Expiry Variable";

            private DateTime? _now;
            private DateTime? _expiryFromVariable;

            public SCD2DateHandler()
            {
                NowVariableName = "System::StartTime";
                GapGranularityUnit = GapGranularityUnitType.Day;
                GapOffset = GapOffsetType.Old_Ends_One_Unit_Ago_New_Starts_Now;
                DesiredExpirySettingForCurrentRecord = DesiredExpirySettingForCurrentRecordType.MS_SQL_DateTime_Max;
                SpecifiedExpiryDateForCurrentRecords = DateTime.MaxValue;
            }

            public string NowVariableName { get; set; }
            public GapGranularityUnitType GapGranularityUnit { get; set; }
            public GapOffsetType GapOffset { get; set; }
            public DesiredExpirySettingForCurrentRecordType DesiredExpirySettingForCurrentRecord { get; set; }
            public DateTime SpecifiedExpiryDateForCurrentRecords { get; set; }
            public string SpecifiedExpiryVariableForCurrentRecords { get; set; }

            internal void ReadProperties(IDTSComponentMetaData100 metaData, ref bool somethingNotFound)
            {
                NowVariableName = SSISUtility.CustomProperty.Load(metaData, PROPNAME_NOW_VARIABLE, NowVariableName, ref somethingNotFound);
                GapGranularityUnit = (GapGranularityUnitType)SSISUtility.CustomProperty.Load(metaData, PROPNAME_GAP_UNIT, (int)GapGranularityUnit, ref somethingNotFound);
                GapOffset = (GapOffsetType)SSISUtility.CustomProperty.Load(metaData, PROPNAME_GAP_OFFSET, (int)GapOffset, ref somethingNotFound);
                DesiredExpirySettingForCurrentRecord = (DesiredExpirySettingForCurrentRecordType)SSISUtility.CustomProperty.Load(metaData, PROPNAME_EXPIRY_SETTING, (int)DesiredExpirySettingForCurrentRecord, ref somethingNotFound);
                SpecifiedExpiryDateForCurrentRecords = SSISUtility.CustomProperty.Load(metaData, PROPNAME_EXPIRY_DATE, SpecifiedExpiryDateForCurrentRecords, ref somethingNotFound);
                SpecifiedExpiryVariableForCurrentRecords = SSISUtility.CustomProperty.Load(metaData, PROPNAME_EXPIRY_VARIABLE, "", ref somethingNotFound);
            }

            internal void SaveProperties(IDTSComponentMetaData100 metaData)
            {
                SSISUtility.CustomProperty.Save(metaData, PROPNAME_NOW_VARIABLE, NowVariableName ?? "");
                SSISUtility.CustomProperty.Save(metaData, PROPNAME_GAP_UNIT, (int)GapGranularityUnit);
                SSISUtility.CustomProperty.Save(metaData, PROPNAME_GAP_OFFSET, (int)GapOffset);
                SSISUtility.CustomProperty.Save(metaData, PROPNAME_EXPIRY_SETTING, (int)DesiredExpirySettingForCurrentRecord);
                SSISUtility.CustomProperty.Save(metaData, PROPNAME_EXPIRY_DATE, SpecifiedExpiryDateForCurrentRecords);
                SSISUtility.CustomProperty.Save(metaData, PROPNAME_EXPIRY_VARIABLE, SpecifiedExpiryVariableForCurrentRecords ?? "");
            }

            /// <summary>Reads "now" (and a variable expiry) once per run; without a readable variable "now" is the clock.</summary>
            internal void PreExecute(IDTSVariableDispenser100 variableDispenser)
            {
                _now = ReadDate(variableDispenser, NowVariableName);
                _expiryFromVariable = DesiredExpirySettingForCurrentRecord == DesiredExpirySettingForCurrentRecordType.Variable
                    ? ReadDate(variableDispenser, SpecifiedExpiryVariableForCurrentRecords)
                    : null;
            }

            private static DateTime? ReadDate(IDTSVariableDispenser100 variableDispenser, string variableName)
            {
                if (variableDispenser == null || string.IsNullOrEmpty(variableName) || !variableDispenser.Contains(variableName))
                    return null;
                IDTSVariables100 variables = null;
                variableDispenser.LockOneForRead(variableName, ref variables);
                try
                {
                    if (variables == null || variables.Count == 0 || variables[0].Value == null)
                        return null;
                    object value = variables[0].Value;
                    return value is DateTimeOffset ? ((DateTimeOffset)value).LocalDateTime : Convert.ToDateTime(value);
                }
                finally
                {
                    if (variables != null) variables.Unlock();
                }
            }

            private DateTime Now { get { return _now ?? DateTime.Now; } }

            private DateTime Truncate(DateTime value)
            {
                switch (GapGranularityUnit)
                {
                    case GapGranularityUnitType.Day: return value.Date;
                    case GapGranularityUnitType.Hour: return value.Date.AddHours(value.Hour);
                    case GapGranularityUnitType.Minute: return value.Date.AddHours(value.Hour).AddMinutes(value.Minute);
                    case GapGranularityUnitType.Second: return new DateTime(value.Ticks - value.Ticks % TimeSpan.TicksPerSecond, value.Kind);
                    default: return value;
                }
            }

            private DateTime AddUnits(DateTime value, int units)
            {
                switch (GapGranularityUnit)
                {
                    case GapGranularityUnitType.Day: return value.AddDays(units);
                    case GapGranularityUnitType.Hour: return value.AddHours(units);
                    case GapGranularityUnitType.Minute: return value.AddMinutes(units);
                    case GapGranularityUnitType.Second: return value.AddSeconds(units);
                    default: return value.AddMilliseconds(units);
                }
            }

            /// <summary>The effective date of a new version.</summary>
            public DateTime GetEffective()
            {
                DateTime now = Truncate(Now);
                switch (GapOffset)
                {
                    case GapOffsetType.Old_Ends_Two_Units_Ago_New_Starts_One_Unit_Ago: return AddUnits(now, -1);
                    case GapOffsetType.Old_Ends_Now_New_Starts_One_Unit_From_Now: return AddUnits(now, 1);
                    default: return now;
                }
            }

            /// <summary>The expiry date of a current version (forCurrentRecord) or of a version being expired.</summary>
            public DateTime? GetExpiry(bool forCurrentRecord)
            {
                if (forCurrentRecord)
                {
                    switch (DesiredExpirySettingForCurrentRecord)
                    {
                        case DesiredExpirySettingForCurrentRecordType.MS_SQL_SmallDateTime_Max: return new DateTime(2079, 6, 6, 23, 59, 0);
                        case DesiredExpirySettingForCurrentRecordType.Null_Value: return null;
                        case DesiredExpirySettingForCurrentRecordType.Specified_Date: return SpecifiedExpiryDateForCurrentRecords;
                        case DesiredExpirySettingForCurrentRecordType.Variable: return _expiryFromVariable;
                        default: return new DateTime(9999, 12, 31, 23, 59, 59, 997);
                    }
                }
                return AddUnits(GetEffective(), -1);
            }

            /// <summary>A version is current when it has begun and has not yet expired as of "now".</summary>
            public bool IsCurrent(DateTime? effectiveDate, DateTime? expiryDate)
            {
                DateTime now = Now;
                if (effectiveDate.HasValue && effectiveDate.Value > now) return false;
                return !expiryDate.HasValue || expiryDate.Value >= Truncate(now);
            }
        }

        /// <summary>How new rows get surrogate keys: seed and increment, given directly or by variables.</summary>
        public class SurrogateKeyHandler
        {
            internal const string PROPNAME_SEED_BY_VARIABLE = "Surrogate Key Seed By Variable?";
            internal const string PROPNAME_SEED = "Surrogate Key Seed";
            internal const string PROPNAME_SEED_VARIABLE = "Surrogate Key Seed Variable";
            internal const string PROPNAME_SEED_VARIABLE_GUARANTEED = "Surrogate Key Seed Variable Guaranteed";
            internal const string PROPNAME_INCREMENT_BY_VARIABLE = "Surrogate Key Increment By Variable?";
            internal const string PROPNAME_INCREMENT = "Surrogate Key Increment";
            internal const string PROPNAME_INCREMENT_VARIABLE = "Surrogate Key Increment Variable";

            public SurrogateKeyHandler()
            {
                SeedManual = 0;
                IncrementManual = 1;
                SeedVariable = "";
                IncrementVariable = "";
            }

            public bool ManageKeys { get; set; }
            public bool SeedByVariable { get; set; }
            public decimal SeedManual { get; set; }
            public string SeedVariable { get; set; }
            public bool SeedVariableGuaranteed { get; set; }
            public bool IncrementByVariable { get; set; }
            public decimal IncrementManual { get; set; }
            public string IncrementVariable { get; set; }

            internal void ReadProperties(IDTSComponentMetaData100 metaData, ref bool somethingNotFound)
            {
                SeedByVariable = SSISUtility.CustomProperty.Load(metaData, PROPNAME_SEED_BY_VARIABLE, false, ref somethingNotFound);
                SeedManual = SSISUtility.CustomProperty.Load(metaData, PROPNAME_SEED, 0m, ref somethingNotFound);
                SeedVariable = SSISUtility.CustomProperty.Load(metaData, PROPNAME_SEED_VARIABLE, "", ref somethingNotFound);
                SeedVariableGuaranteed = SSISUtility.CustomProperty.Load(metaData, PROPNAME_SEED_VARIABLE_GUARANTEED, false, ref somethingNotFound);
                IncrementByVariable = SSISUtility.CustomProperty.Load(metaData, PROPNAME_INCREMENT_BY_VARIABLE, false, ref somethingNotFound);
                IncrementManual = SSISUtility.CustomProperty.Load(metaData, PROPNAME_INCREMENT, 1m, ref somethingNotFound);
                IncrementVariable = SSISUtility.CustomProperty.Load(metaData, PROPNAME_INCREMENT_VARIABLE, "", ref somethingNotFound);
            }

            internal void SaveProperties(IDTSComponentMetaData100 metaData)
            {
                SSISUtility.CustomProperty.Save(metaData, PROPNAME_SEED_BY_VARIABLE, SeedByVariable);
                SSISUtility.CustomProperty.Save(metaData, PROPNAME_SEED, SeedManual);
                SSISUtility.CustomProperty.Save(metaData, PROPNAME_SEED_VARIABLE, SeedVariable ?? "");
                SSISUtility.CustomProperty.Save(metaData, PROPNAME_SEED_VARIABLE_GUARANTEED, SeedVariableGuaranteed);
                SSISUtility.CustomProperty.Save(metaData, PROPNAME_INCREMENT_BY_VARIABLE, IncrementByVariable);
                SSISUtility.CustomProperty.Save(metaData, PROPNAME_INCREMENT, IncrementManual);
                SSISUtility.CustomProperty.Save(metaData, PROPNAME_INCREMENT_VARIABLE, IncrementVariable ?? "");
            }
        }
    }
}
