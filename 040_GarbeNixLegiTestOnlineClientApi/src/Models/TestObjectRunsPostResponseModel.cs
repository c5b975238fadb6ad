/*
 * Data contract for the ids returned after posting a run: the object's Guid and the new run id.
 */
using System;
using System.Runtime.Serialization;
using AutoMapper;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class TestObjectRunsPostResponseModel
    {
        /// <summary>
        /// The wire name objectGuid differs from the property name ObjectId.
        /// </summary>
        [DataMember(Name = "objectGuid")]
        public Guid ObjectId { get; set; }

        [DataMember(Name = "runId")]
        public long RunId { get; set; }
    }
}
