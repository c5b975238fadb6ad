/*
 * A message attached to a test object run and classified by message type id.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestMessage
    {
        Int64 Id { get; set; }
     
        Int64 MessageTypeId { get; set; }
     
        Int64 TestObjectRunId { get; set; }
     
        String Message { get; set; }
    }
}
