/*
 * One assertion record for a test object run: a pass flag, name and timestamp, plus expected and
 * actual results stored as bytes with their type names, the inputs
 * SerializationHandler.Deserialize takes.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestAssert
    {
        Int64 Id { get; set; }
     
        Int64 TestObjectRunId { get; set; }
     
        Boolean Pass { get; set; }
     
        String ExpectedObjectType { get; set; }
     
        String ActualObjectType { get; set; }
     
        Byte[] ActualResult { get; set; }
     
        Byte[] ExpectedResult { get; set; }
     
        DateTime Timestamp { get; set; }
     
        String AssertName { get; set; }
    }
}
