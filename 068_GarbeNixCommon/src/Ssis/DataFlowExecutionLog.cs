/*
 * Holds one log entry recorded while an SSIS data flow runs. It exposes settable properties only,
 * with no validation or behavior, and its status uses the SsisExecutionStatus enum.
 */
using System;
using GarbeNix.Common.Enums;

namespace GarbeNix.Common.Ssis
{
    public class DataFlowExecutionLog
    {
        public DataFlowExecutionLog()
        {}

        public int Id { get; set; }

        public string Event { get; set; }

        public string Computer { get; set; }

        public string Operator { get; set; }

        public string Source { get; set; }

        public Guid SourceId { get; set; }

        public Guid ExecutionId { get; set; }

        public DateTime LogTime { get; set; }

        public int DataCode { get; set; }

        public string Message { get; set; }

        public SsisExecutionStatus Status { get; set; }

        public string TaskName { get; set; }
    }
}
