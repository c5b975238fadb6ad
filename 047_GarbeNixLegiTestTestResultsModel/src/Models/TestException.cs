/*
 * Exception details recorded against a test object run through TestObjectRunId: message, stack
 * trace, source location and time.
 */
using System;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestException : ITestException
    {
        public virtual long Id { get; set; }

        public virtual long TestObjectRunId { get; set; }

        public virtual string ExceptionMessage { get; set; }

        public virtual string StackTrace { get; set; }

        public virtual string SourceLocation { get; set; }

        public virtual DateTime Timestamp { get; set; }
    }
}
