/*
 * Data contract for a run as read back, with nested child runs, its asserts, parameters and
 * status, and a run time derived from its start and end.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class TestObjectRunExtendedResponseModel
    {
        [DataMember(Name = "id")]
        public long Id { get; set; }

        [DataMember(Name = "parentId")]
        public long? ParentId { get; set; }

        [DataMember(Name = "startTime")]
        public DateTime StartTime { get; set; }

        [DataMember(Name = "endTime")]
        public DateTime? EndTime { get; set; }

        /// <summary>
        /// This value is computed on each read and has no setter, so it always follows StartTime
        /// and EndTime. A start of 10:00:00 and an end of 10:01:30 give 90.0, and a run without an
        /// EndTime gives null.
        /// </summary>
        [DataMember(Name = "runTimeInSeconds")]
        public double? RunTimeInSeconds
        {
            get
            {
                if (!EndTime.HasValue)
                {
                    return null;
                }
                // DateTime subtraction ignores Kind, so both times must be in the same zone for
                // the result to hold; an end before the start yields a negative value.
                return (EndTime.Value - StartTime).TotalSeconds;
            }
        }

        [DataMember(Name = "testObjectStatus")]
        public TestObjectStatus TestObjectStatus { get; set; }

        [DataMember(Name = "testObjectUniqueId")]
        public Guid TestObjectUniqueId { get; set; }

        [DataMember(Name = "testObjectName")]
        public string TestObjectName { get; set; }

        [DataMember(Name = "numberOfTestsRun")]
        public long NumberOfTestsRun { get; set; }

        [DataMember(Name = "isDataDriven")]
        public bool IsDataDriven { get; set; }

        [DataMember(Name = "hasAsserts")]
        public bool HasAsserts { get; set; }

        [DataMember(Name = "hasExceptions")]
        public bool HasExceptions { get; set; }

        [DataMember(Name = "status")]
        public TestObjectRunStatusResponseModel Status { get; set; }

        [DataMember(Name = "asserts")]
        public List<AssertResponseModel> Asserts { get; set; }

        /// <summary>
        /// Children repeat this type, so a run tree nests to any depth; with no EmitDefaultValue
        /// setting, null lists and dictionaries are written as null.
        /// </summary>
        [DataMember(Name = "children")]
        public List<TestObjectRunExtendedResponseModel> Children { get; set; }

        [DataMember(Name = "parameters")]
        public Dictionary<string, string> Parameters { get; set; }
    }
}
