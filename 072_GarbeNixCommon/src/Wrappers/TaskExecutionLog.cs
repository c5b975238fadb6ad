/*
 * Holds one execution log row for a source within an execution. The row has a status of the
 * SsisExecutionStatus type and a parent source id for nesting. It also carries a start time, an
 * optional end time, error, warning and record counts, three utilization figures, and three spare
 * slots each for numbers, dates and strings. Every property is a plain getter and setter over its
 * field, with no validation or derived values. Optional figures are nullable so that a value that
 * was never reported stays distinguishable from a reported zero.
 */
using System;
namespace GarbeNix.Common.Wrappers
{
    using GarbeNix.Common.Enums;

    public class TaskExecutionLog
    {
        #region Private Member Variables


        private long iLogId;
        private string iExecutionId;
        /// <summary>
        /// An enum field, so before assignment it holds the enum's zero value, not an empty or
        /// unknown state.
        /// </summary>
        private SsisExecutionStatus iExecutionStatus;
        private string iSourceId;
        /// <summary>
        /// Points at another source's id to form a hierarchy. The class does not check that the
        /// referenced source exists or that no cycle is formed.
        /// </summary>
        private string iParentSourceId;
        private string iSourceName;
        private string iSourceType;
        /// <summary>
        /// Not nullable, unlike the end time. An unassigned start reads as DateTime.MinValue, so
        /// callers must set it explicitly.
        /// </summary>
        private DateTime iExecutionStartDateTime;
        /// <summary>
        /// Null means no end time has been recorded. Nothing here enforces that it falls after the
        /// start time.
        /// </summary>
        private DateTime? iExecutionEndDateTime;
        /// <summary>
        /// The counts are nullable: null means no count was supplied, while 0 means a count of zero
        /// was supplied.
        /// </summary>
        private int? iTotalErrorCount;
        private int? iTotalWarningCount;
        /// <summary>
        /// Extracted and loaded totals are held as long, so they can exceed the int range used for
        /// the error and warning counts. Nothing requires loaded to be no greater than extracted.
        /// </summary>
        private long? iTotalRecordsExtracted;
        private long? iTotalRecordsLoaded;
        /// <summary>
        /// The utilization figures are stored as given. The class fixes no unit or range, so a
        /// percentage or a fraction would both be accepted.
        /// </summary>
        private double? iCpuUtilization;
        private double? iRamUtilization;
        private double? iDiskUtilization;
        /// <summary>
        /// Three generic slots each for decimals, dates and strings. The class gives them no
        /// meaning; their interpretation is left entirely to the code that writes and reads them.
        /// </summary>
        private decimal? iCustomValueNumber1;
        private decimal? iCustomValueNumber2;
        private decimal? iCustomValueNumber3;
        private DateTime? iCustomValueDateTime1;
        private DateTime? iCustomValueDateTime2;
        private DateTime? iCustomValueDateTime3;
        /// <summary>
        /// The string slots have no length limit here, so any limit comes from wherever the row is
        /// stored.
        /// </summary>
        private string iCustomValueString1;
        private string iCustomValueString2;
        private string iCustomValueString3;
        #endregion

        /// <summary>
        /// Assigns nothing. Nullable fields start null, LogId starts at 0, ExecutionStartDateTime
        /// starts at DateTime.MinValue and ExecutionStatus starts at its zero value.
        /// </summary>
        public TaskExecutionLog()
        { }

        #region Public Properties

        public long LogId
        {
            get { return this.iLogId; }
            set { this.iLogId = value; }
        }

        public string ExecutionId
        {
            get { return this.iExecutionId; }
            set { this.iExecutionId = value; }
        }

        /// <summary>
        /// The setter accepts any value of the enum type, including a cast integer that matches no
        /// named member.
        /// </summary>
        public SsisExecutionStatus ExecutionStatus
        {
            get { return this.iExecutionStatus; }
            set { this.iExecutionStatus = value; }
        }

        public string SourceId
        {
            get { return this.iSourceId; }
            set { this.iSourceId = value; }
        }

        public string ParentSourceId
        {
            get { return this.iParentSourceId; }
            set { this.iParentSourceId = value; }
        }

        public string SourceName
        {
            get { return this.iSourceName; }
            set { this.iSourceName = value; }
        }

        public string SourceType
        {
            get { return this.iSourceType; }
            set { this.iSourceType = value; }
        }

        public DateTime ExecutionStartDateTime
        {
            get { return this.iExecutionStartDateTime; }
            set { this.iExecutionStartDateTime = value; }
        }

        /// <summary>
        /// Can be set back to null after a value was stored. Nothing prevents clearing a recorded
        /// end time.
        /// </summary>
        public DateTime? ExecutionEndDateTime
        {
            get { return this.iExecutionEndDateTime; }
            set { this.iExecutionEndDateTime = value; }
        }

        public int? TotalErrorCount
        {
            get { return this.iTotalErrorCount; }
            set { this.iTotalErrorCount = value; }
        }

        public int? TotalWarningCount
        {
            get { return this.iTotalWarningCount; }
            set { this.iTotalWarningCount = value; }
        }

        public long? TotalRecordsExtracted
        {
            get { return this.iTotalRecordsExtracted; }
            set { this.iTotalRecordsExtracted = value; }
        }

        public long? TotalRecordsLoaded
        {
            get { return this.iTotalRecordsLoaded; }
            set { this.iTotalRecordsLoaded = value; }
        }

        public double? CpuUtilization
        {
            get { return this.iCpuUtilization; }
            set { this.iCpuUtilization = value; }
        }

        public double? RamUtilization
        {
            get { return this.iRamUtilization; }
            set { this.iRamUtilization = value; }
        }

        public double? DiskUtilization
        {
            get { return this.iDiskUtilization; }
            set { this.iDiskUtilization = value; }
        }

        /// <summary>
        /// Decimal keeps exact base-ten values, unlike the double used for the utilization figures.
        /// </summary>
        public decimal? CustomValueNumber1
        {
            get { return this.iCustomValueNumber1; }
            set { this.iCustomValueNumber1 = value; }
        }

        public decimal? CustomValueNumber2
        {
            get { return this.iCustomValueNumber2; }
            set { this.iCustomValueNumber2 = value; }
        }

        public decimal? CustomValueNumber3
        {
            get { return this.iCustomValueNumber3; }
            set { this.iCustomValueNumber3 = value; }
        }

        public DateTime? CustomValueDateTime1
        {
            get { return this.iCustomValueDateTime1; }
            set { this.iCustomValueDateTime1 = value; }
        }

        public DateTime? CustomValueDateTime2
        {
            get { return this.iCustomValueDateTime2; }
            set { this.iCustomValueDateTime2 = value; }
        }

        public DateTime? CustomValueDateTime3
        {
            get { return this.iCustomValueDateTime3; }
            set { this.iCustomValueDateTime3 = value; }
        }

        public string CustomValueString1
        {
            get { return this.iCustomValueString1; }
            set { this.iCustomValueString1 = value; }
        }

        public string CustomValueString2
        {
            get { return this.iCustomValueString2; }
            set { this.iCustomValueString2 = value; }
        }

        public string CustomValueString3
        {
            get { return this.iCustomValueString3; }
            set { this.iCustomValueString3 = value; }
        }

        #endregion
    }
}
