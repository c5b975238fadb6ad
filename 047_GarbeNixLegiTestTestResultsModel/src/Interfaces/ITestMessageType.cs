/*
 * A message type with its id, name and description.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestMessageType
    {
        Int64 Id { get; set; }
     
        String TypeName { get; set; }
     
        String Description { get; set; }
    }
}
