/*
 * Data contract for sending a run: an optional parent run id, a start and optional end time, a
 * status, covered items and the number of tests run.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class TestObjectRunRequestModel
    {
        /// <summary>
        /// None of these members set EmitDefaultValue, so a null ParentId or EndTime is written as
        /// null rather than omitted.
        /// </summary>
        [DataMember(Name = "parentId")]
        public long? ParentId { get; set; }

        [DataMember(Name = "startTime")]
        public DateTime StartTime { get; set; }

        [DataMember(Name = "endTime")]
        public DateTime? EndTime { get; set; }

        [DataMember(Name = "testObjectStatus")]
        public TestObjectStatus TestObjectStatus { get; set; }

        [DataMember(Name = "coveredItems")]
        public List<TestObjectCoveredItemRequestModel> CoveredItems { get; set; }

        [DataMember(Name = "numberOfTestsRun")]
        public long NumberOfTestsRun { get; set; }
    }
}
