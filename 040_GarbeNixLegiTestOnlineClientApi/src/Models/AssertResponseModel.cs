/*
 * Data contract for an assert record. It holds its id, owning run id and pass flag, the expected
 * and actual results as raw bytes with their type names, and a timestamp, each under a camelCase
 * wire name.
 */
using System;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class AssertResponseModel
    {
        [DataMember(Name = "id", EmitDefaultValue = false)]
        public long Id { get; set; }

        [DataMember(Name = "name", EmitDefaultValue = false)]
        public string Name { get; set; }

        [DataMember(Name = "testObjectRunId", EmitDefaultValue = false)]
        public long TestObjectRunId { get; set; }

        /// <summary>
        /// Because EmitDefaultValue is false, a false Pass is not written on serialization, in the
        /// same way that an Id of 0 or a null byte array is left out.
        /// </summary>
        [DataMember(Name = "pass", EmitDefaultValue = false)]
        public bool Pass { get; set; }

        [DataMember(Name = "expectedObjectType", EmitDefaultValue = false)]
        public string ExpectedObjectType { get; set; }

        [DataMember(Name = "actualObjectType", EmitDefaultValue = false)]
        public string ActualObjectType { get; set; }

        [DataMember(Name = "expectedResult", EmitDefaultValue = false)]
        public byte[] ExpectedResult { get; set; }

        [DataMember(Name = "actualResult", EmitDefaultValue = false)]
        public byte[] ActualResult { get; set; }

        [DataMember(Name = "timestamp", EmitDefaultValue = false)]
        public DateTime Timestamp { get; set; }
    }
}
