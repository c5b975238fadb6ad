/*
 * Message text with the name and description of its type as strings, carrying no ids.
 */
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestMessageContainer : ITestMessageContainer
    {
        public string Message { get; set; }

        public string MessageTypeName { get; set; }

        public string MessageTypeDescription { get; set; }
    }
}
