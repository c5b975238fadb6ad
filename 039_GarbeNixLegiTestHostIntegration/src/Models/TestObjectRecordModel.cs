/*
 * Holds the status of one test object within one run. Each constructor identifies the object in
 * one way, either by a numeric id or by a unique id.
 */
using System;

using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.HostIntegration.Models
{
    public class TestObjectRecordModel
    {
        public TestObjectRecordModel(Int64 runId, Int64 objectId, TestObjectStatus testObjectStatus) {
            this.RunId = runId;
            this.ObjectId = objectId;
            this.TestObjectStatus = testObjectStatus;
        }

        /// <summary>
        /// This constructor leaves ObjectId at 0, and the other leaves ObjectUniqueId at
        /// Guid.Empty.
        /// </summary>
        public TestObjectRecordModel(Int64 runId, Guid objectUniqueId, TestObjectStatus testObjectStatus)
        {
            this.RunId = runId;
            this.ObjectUniqueId = objectUniqueId;
            this.TestObjectStatus = testObjectStatus;
        }

        public Int64 RunId { get; private set; }
        public Int64 ObjectId { get; private set; }
        public Guid ObjectUniqueId { get; private set; }
        /// <summary>
        /// Only the status can change after construction.
        /// </summary>
        public TestObjectStatus TestObjectStatus { get; set; }
    }
}
