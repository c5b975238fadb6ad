/*
 * Key-value pair recorded against one test object run.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestKeyValuePair
    {
        Int64 Id { get; set; }
     
        Int64 TestObjectRunId { get; set; }
     
        String Key { get; set; }
     
        String Value { get; set; }
    }
}
