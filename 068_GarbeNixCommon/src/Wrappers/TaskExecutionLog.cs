/*
 * Carries one task's execution log entry as plain settable properties, repeating many
 * PackageExecutionLog fields but without PropertyChanged, so setting a value here raises no event.
 */
using GarbeNix.Common.Enums;
using System;


namespace GarbeNix.Common.Wrappers
{
    public class TaskExecutionLog
    {
        public double? CpuUtilization { get; set; }
        public DateTime? CustomValueDateTime1 { get; set; }
        public DateTime? CustomValueDateTime2 { get; set; }
        public DateTime? CustomValueDateTime3 { get; set; }
        public decimal? CustomValueNumber1 { get; set; }
        public decimal? CustomValueNumber2 { get; set; }
        public decimal? CustomValueNumber3 { get; set; }
        public string CustomValueString1 { get; set; }
        public string CustomValueString2 { get; set; }
        public string CustomValueString3 { get; set; }
        public double? DiskUtilization { get; set; }
        /// <summary>
        /// Nullable while ExecutionStartDateTime is not, so an entry can hold a start time with no
        /// end time.
        /// </summary>
        public DateTime? ExecutionEndDateTime { get; set; }
        public string ExecutionId { get; set; }
        public DateTime ExecutionStartDateTime { get; set; }
        /// <summary>
        /// Called ExecutionStatus here but Status on PackageExecutionLog; both use the
        /// SsisExecutionStatus enum.
        /// </summary>
        public SsisExecutionStatus ExecutionStatus { get; set; }
        public long LogId { get; set; }
        public string ParentSourceId { get; set; }
        public double? RamUtilization { get; set; }
        public string SourceId { get; set; }
        public string SourceName { get; set; }
        public string SourceType { get; set; }
        /// <summary>
        /// These counts are nullable, so null stays distinct from a recorded zero.
        /// </summary>
        public int? TotalErrorCount { get; set; }
        public long? TotalRecordsExtracted { get; set; }
        public long? TotalRecordsLoaded { get; set; }
        public int? TotalWarningCount { get; set; }
    }

}
