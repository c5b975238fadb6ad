/*
 * Plain data holder for one logged event of an SSIS data-flow execution. Every property is freely
 * settable and no validation or logic is applied, so callers fill and read it directly.
 */
using System;
using GarbeNix.Common.Enums;

namespace GarbeNix.Common.Ssis
{
    public class DataFlowExecutionLog
    {
        public int Id { get; set; }
        public string Event { get; set; }
        public string Computer { get; set; }
        public string Operator { get; set; }
        public string Source { get; set; }
        public Guid SourceId { get; set; }
        public Guid ExecutionId { get; set; }
        public DateTime LogTime { get; set; }
        public Int32 DataCode { get; set; }
        public string Message { get; set; }
        public SsisExecutionStatus Status { get; set; }
        public string TaskName { get; set; }

    }
}
