/*
 * Data contracts for a test run as the service returns it: identity, parent, timing, status and
 * counters, the items the run covered, and a nested breakdown of test outcomes. The
 * TestObjectStatus enum comes from the shared core contracts. It serves both as the run's own
 * status and as the worst status in the breakdown.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using GarbeNix.LegiTest.Contracts.Core;

// ReSharper disable InconsistentNaming

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class TestRunResponseModel
    {
        [DataMember(Name = "id", EmitDefaultValue = false)]
        public long Id { get; set; }

        /// <summary>
        /// A ParentId of 0 is the default value, so it is not written out.
        /// </summary>
        [DataMember(Name = "parentId", EmitDefaultValue = false)]
        public long ParentId { get; set; }

        [DataMember(Name = "startTime", EmitDefaultValue = false)]
        public DateTime StartTime { get; set; }

        /// <summary>
        /// Nullable, so an absent value is null rather than a default DateTime, and with
        /// EmitDefaultValue false a null is left out of the JSON.
        /// </summary>
        [DataMember(Name = "endTime", EmitDefaultValue = false)]
        public DateTime? EndTime { get; set; }

        [DataMember(Name = "runTimeInSeconds", EmitDefaultValue = false)]
        public double? RunTimeInSeconds { get; set; }

        [DataMember(Name = "testObjectStatus", EmitDefaultValue = false)]
        public TestObjectStatus TestObjectStatus { get; set; }

        [DataMember(Name = "testObjectUniqueId", EmitDefaultValue = false)]
        public Guid TestObjectUniqueId { get; set; }

        /// <summary>
        /// TestObjectName, HasAsserts and HasExceptions have no EmitDefaultValue setting, so they
        /// are written even when null or false.
        /// </summary>
        [DataMember(Name = "testObjectName")]
        public string TestObjectName { get; set; }

        [DataMember(Name = "coveredItems", EmitDefaultValue = false)]
        public List<TestObjectCoveredItemRequestModel> CoveredItems { get; set; }

        [DataMember(Name = "numberOfTestsRun", EmitDefaultValue = false)]
        public long NumberOfTestsRun { get; set; }

        [DataMember(Name = "isDataDriven", EmitDefaultValue = false)]
        public bool IsDataDriven { get; set; }

        [DataMember(Name = "hasAsserts")]
        public bool HasAsserts { get; set; }

        [DataMember(Name = "hasExceptions")]
        public bool HasExceptions { get; set; }

        [DataMember(Name = "status", EmitDefaultValue = false)]
        public TestObjectRunStatusResponseModel Status { get; set; }
    }

    [DataContract]
    public class TestObjectCoveredItemRequestModel
    {
        [DataMember(Name = "contextId", EmitDefaultValue = false)]
        public Guid ContextId { get; set; }

        [DataMember(Name = "path", EmitDefaultValue = false)]
        public string Path { get; set; }
    }

    [DataContract]
    public class TestObjectRunStatusResponseModel
    {
        [DataMember(Name = "numberOfTests", EmitDefaultValue = false)]
        public long NumberOfTests { get; set; }

        [DataMember(Name = "passed", EmitDefaultValue = false)]
        public long Passed { get; set; }

        [DataMember(Name = "failed", EmitDefaultValue = false)]
        public long Failed { get; set; }

        [DataMember(Name = "skipped", EmitDefaultValue = false)]
        public long Skipped { get; set; }

        [DataMember(Name = "inconclusive", EmitDefaultValue = false)]
        public long Inconclusive { get; set; }

        [DataMember(Name = "suppressed", EmitDefaultValue = false)]
        public long Suppressed { get; set; }

        /// <summary>
        /// WorstStatus is always emitted, unlike the counters above it, which drop out of the JSON
        /// when they are zero.
        /// </summary>
        [DataMember(Name = "worstStatus")]
        public TestObjectStatus WorstStatus { get; set; }
    }
}
