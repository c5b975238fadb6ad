/*
 * Records an exception raised during the run given by TestObjectRunId, with its message, stack
 * trace, source location and time.
 */
using System;

namespace GarbeNix.LegiTest.HostIntegration.Models
{
    public class TestExceptionModel
    {
        public long Id { get; set; }
        public long TestObjectRunId { get; set; }

        public string ExceptionMessage { get; set; }
        public string StackTrace { get; set; }
        public string SourceLocation { get; set; }

        public DateTime Timestamp { get; set; }
    }
}
