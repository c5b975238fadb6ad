/*
 * Status of one object within one run, together with a list of message ids.
 */
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestObjectRecord : ITestObjectRecord
    {
        /// <summary>
        /// RunId and ObjectId are fixed here by their private setters. MessageIds starts empty, but
        /// its public setter lets a caller replace it, even with null.
        /// </summary>
        public TestObjectRecord(long runId, long objectId, TestObjectStatus testObjectStatus)
        {
            RunId = runId;
            ObjectId = objectId;
            TestObjectStatus = testObjectStatus;
            MessageIds = new List<long>();
        }

        public long RunId { get; private set; }

        public long ObjectId { get; private set; }

        public List<long> MessageIds { get; set; }

        public TestObjectStatus TestObjectStatus { get; set; }
    }
}
