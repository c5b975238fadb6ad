/*
 * Pairs a TestObjectRun with a name-to-value dictionary of its parameters.
 */
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestObjectParameterContainer
    {
        public TestObjectRun TestObjectRun { get; set; }

        public Dictionary<string, string> Parameters { get; set; }

        /// <summary>
        /// Stores both references as passed, with no null checks. The empty constructor leaves both
        /// null.
        /// </summary>
        public TestObjectParameterContainer(TestObjectRun testObjectRun, Dictionary<string, string> parameters)
        {
            this.TestObjectRun = testObjectRun;
            this.Parameters = parameters;
        }

        public TestObjectParameterContainer() { }
    }
}
