/*
 * Exception captured during a test object run: message, stack trace, source location and time.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestException
    {
        Int64 Id { get; set; }
     
        Int64 TestObjectRunId { get; set; }
     
        String ExceptionMessage { get; set; }
     
        String StackTrace { get; set; }
     
        String SourceLocation { get; set; }
     
        DateTime Timestamp { get; set; }
    }
}
