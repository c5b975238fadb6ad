/*
 * Message text combined with its message type's name and description.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestMessageContainer
    {
        String Message { get; set; }
     
        String MessageTypeName { get; set; }
     
        String MessageTypeDescription { get; set; }
    }
}
