/*
 * One assert recorded for a test object run. It holds a pass flag, the expected and actual values
 * as raw bytes with their type names, a timestamp and a name.
 */
using System;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestAssert : ITestAssert
    {
        public virtual long Id { get; set; }

        public virtual long TestObjectRunId { get; set; }

        public virtual bool Pass { get; set; }

        public virtual string ExpectedObjectType { get; set; }

        public virtual string ActualObjectType { get; set; }

        public virtual byte[] ActualResult { get; set; }

        public virtual byte[] ExpectedResult { get; set; }

        public virtual DateTime Timestamp { get; set; }

        public virtual string AssertName { get; set; }
    }
}
